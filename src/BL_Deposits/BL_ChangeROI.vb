' Holds two configuration strings for its screen, a caption source and a schema, through get/set
' properties, and creates its data-access, XML message and string helper objects with each
' instance.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_Deposits
Imports WELNONOFRW.FRW
Imports System.Data

Namespace BL_Deposits
Public Class BL_ChangeROI

    'Property Declaration

    Private _ScrXmlCaption, _ScrXmlSchema As String
    Private strLclRet(2) As String
    Private strErrMsg, StrMsgParam, StrMsgRepl As String
    Private strlang As String
    Private strModBrID As String
    Private strModCusID As String
    Private strModMemID As String
    Private ds As New DataSet
    Private ColnEntVar() As Collection

    'Must have in all class modules
    Private objDAL As New DAL_ChangeROI
    Private objXMLMsg As New clsXMLMessage
    Private objBSyGen As New clsWELNONOGEN
    Private objTDll As New TTDeveloper.StrManip


    ''' <summary>
    ''' Both properties store and return their strings as given, with no checking on set.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set

    End Property


    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
End Class
End Namespace
