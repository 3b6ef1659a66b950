Imports VTBase80
Imports VTUtility80

''' <summary>
''' Where the brokerage keeps its data: the brokerage database, the program's OT database, the
''' web ini file and the name of the settings table inside the databases.
''' </summary>
Public Class CDBUtils

    Private Const BROKERAGE_DB As String = "\Brokerage\Brokerage.otd"
    Private Const OT_DB As String = "\OT.otd"
    Private Const WEB_INI As String = "\web.ini"
    Private Const INI_TABLE As String = "INI"

    Private Const INI_SECTION_LOGIN As String = "Login"

    ''' <summary>
    ''' The earliest date Jet stores (day 0 of OLE Automation dates). Earlier dates, Date.MinValue
    ''' among them, are stored as this one.
    ''' </summary>
    Private Shared ReadOnly mdEmptyDate As Date = Date.FromOADate(0)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The Brokerage folder and an empty brokerage database are made when missing; UpdateDB
    ''' then gives the database its tables.
    ''' </summary>
    Public Shared ReadOnly Property BrokerageDBPath() As String
        Get
            Dim sPath As String = modAppUtils.AppPath & BROKERAGE_DB
            If Not IO.File.Exists(sPath) Then
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
                VCheck.modGlobals.goDBEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
            End If
            Return sPath
        End Get
    End Property

    Public Shared ReadOnly Property OTDBPath() As String
        Get
            Return modAppUtils.AppPath & OT_DB
        End Get
    End Property

    ''' <summary>
    ''' Relative to AppPath, which callers put in front.
    ''' </summary>
    Public Shared ReadOnly Property WebINIPath() As String
        Get
            Return WEB_INI
        End Get
    End Property

    Public Shared ReadOnly Property INITableName() As String
        Get
            Return INI_TABLE
        End Get
    End Property

    ''' <summary>
    ''' The user's web site login, kept in the OT database settings ([Login] ID and Password).
    ''' Missing values come back empty.
    ''' </summary>
    Public Shared Sub GetNSLogin(ByRef sID As String, ByRef sPassword As String)
        Dim oIni As New VCheck.CIni(OTDBPath, INI_TABLE)

        sID = oIni.LoadData(INI_SECTION_LOGIN, "ID", "")
        sPassword = oIni.LoadData(INI_SECTION_LOGIN, "Password", "")

        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' A date Jet can store: dates before 30 December 1899 become that date, later ones are
    ''' kept as they are.
    ''' </summary>
    Public Shared Function CleanDate(ByVal dDate As Date) As Date
        If dDate < mdEmptyDate Then Return mdEmptyDate
        Return dDate
    End Function

End Class
