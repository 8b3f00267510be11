''' <summary>
''' Declares an empty public class with no members.
''' </summary>
Public Class BL_SpecialInfo

End Class
