Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Public Class Configuration

    ''' <summary>
    ''' konštruktor
    ''' </summary>
    ''' <param name="_appDir">(podadresár v profile užívateľa, kam sa zapíše konfigurácia)</param>
    ''' <param name="_fileName">(meno súboru s konfiguráciou)</param>
    ''' <param name="_baseDir">(základný adresár, kam sa bude zapisovať...Spričinku sa predpokladá Application Data)</param>
    ''' <param name="_showException">(O akých chybách to kniha oznamuje užívateľovi)</param>
    Public Sub New(ByVal _appDir As String, _
                   Optional ByVal _fileName As String = "config.bin", _
                   Optional ByVal _baseDir As Environment.SpecialFolder = Environment.SpecialFolder.ApplicationData, _
                   Optional ByVal _showException As ErrorMessages = ErrorMessages.All)
        Me.AppDir = _appDir
        Me.FileName = _fileName
        Me.SetBaseDir(_baseDir)
        Me.ShowException = _showException
    End Sub

    ''' <summary>
    ''' meno konfiguračného súboru.. priklad: config.bin
    ''' </summary>
    Public Property FileName() As String

    ''' <summary>
    ''' meno podadresáru toho základného
    ''' </summary>
    Public Property AppDir() As String

    ''' <summary>
    ''' nastavenie základného adresáru (bez možnosti zmeny)
    ''' </summary>
    Private _BaseDir As String
    Public ReadOnly Property BaseDir() As String
        Get
            Return _BaseDir
        End Get
    End Property

    ''' <summary>
    ''' nastavenie základneho adresára
    ''' </summary>
    Public Sub SetBaseDir(ByVal dir As Environment.SpecialFolder)
        _BaseDir = Environment.GetFolderPath(dir)
    End Sub

    ''' <summary>
    ''' možnosť prepísať cestu k základnému adresáru
    ''' </summary>
    Public Sub SetBaseDir(ByVal dir As String)
        _BaseDir = dir
    End Sub

    ''' <summary>
    ''' Kniha si pri každom použití skombinuje celú cestu.
    ''' </summary>
    Public ReadOnly Property FullPath() As String
        Get
            Return Path.Combine(Path.Combine(Me.BaseDir, Me.AppDir), Me.FileName)
        End Get
    End Property

    ''' <summary>
    ''' O akých chybách to kniha oznamuje užívateľovi/programátorovi
    ''' </summary>
    Public Property ShowException() As ErrorMessages


    ''' <summary>
    ''' deklarácie
    ''' </summary>
    Private bf As New BinaryFormatter With {.Binder = New SavedTypesBinder}
    Private fs As FileStream

    Public Function Save(ByVal what As Object) As Boolean
        Try

            Dim dirPath As String = Path.Combine(Me.BaseDir, Me.AppDir)

            ' ak neexistuje adresar
            If Not Directory.Exists(dirPath) Then Directory.CreateDirectory(dirPath)

            ' vytvorenie suboru s konfiguraciou
            fs = New FileStream(Me.FullPath, FileMode.Create, FileAccess.Write)
            bf.Serialize(fs, what)

            ' vsetko OK
            Return True

        Catch ex As Exception
            ' vypis chyby
            If (Me.ShowException And ErrorMessages.Saving) > 0 Then MsgBox("Počas ukladania konfigurácie sa vyskytla chyba!" & vbNewLine & "(" & Me.FullPath & ")", MsgBoxStyle.Exclamation, "Chyba")
            Return False
        Finally
            ' zatvorenie prud. streamu
            If Not fs Is Nothing Then fs.Close()
        End Try
    End Function

    Public Function Load() As Object
        Dim returnValue As Object = Nothing
        Try

            ' vytvorenie suboru s prud ktory je pre citanie
            fs = New FileStream(Me.FullPath, FileMode.Open, FileAccess.Read)
            returnValue = bf.Deserialize(fs)

        Catch ex As Exception
            ' vypis chyby
            If (Me.ShowException And ErrorMessages.Loading) > 0 Then MsgBox("Počas načítavania konfigurácie sa vyskytla chyba!" & vbNewLine & "(" & Me.FullPath & ")", MsgBoxStyle.Exclamation, "Chyba")
        Finally
            ' zatvorenie prud. streamu
            If Not fs Is Nothing Then fs.Close()
        End Try
        Return returnValue
    End Function

    Public Function Delete() As Boolean
        If File.Exists(Me.FullPath) Then
            Try
                File.Delete(Me.FullPath)
                Return True
            Catch ex As Exception
                If (Me.ShowException And ErrorMessages.Deleting) > 0 Then MsgBox("Nepodarilo sa odstrániť súbor s konfiguráciou!" & vbNewLine & "(" & Me.FullPath & ")", MsgBoxStyle.Exclamation, "Chyba")
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Pre verzie windowsu, kde existuje ACL, kniha zmení prístupové práva k súboru na: Prihlásený užívateľ (Full) a Ľubovoľný užívateľ (Full).
    ''' </summary>
    Public Function GrantAccessToAllUsers()
        Try
            ' použite Shell s utilitou cacls to vsetko zoradi, su to vlastne prava v adresaroch v NTFS
            Shell("cacls """ & Me.FullPath & """ /e /g Users:F", AppWinStyle.Hide)
            ' vsetko ok
            Return True
        Catch ex As Exception
            If (Me.ShowException And ErrorMessages.ChangingACL) > 0 Then MsgBox("Nepodarilo sa zmeniť prístupové práva k súboru konfigurácie!" & vbNewLine & "(" & Me.FullPath & ")", MsgBoxStyle.Exclamation, "Chyba")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Súbor môže prepísať aj iný užívateľ (GrantAccessToAllUsers), preto Load prečíta len typy, ktoré program ukladá.
    ''' </summary>
    Private Class SavedTypesBinder
        Inherits Runtime.Serialization.SerializationBinder
        Private Shared ReadOnly Allowed() As Type = {GetType(ArrayList), GetType(List(Of )), GetType(Point), GetType(String), GetType(Date)}
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, True)
            If Not IsAllowed(t) Then Throw New Runtime.Serialization.SerializationException(typeName)
            Return t
        End Function
        Private Shared Function IsAllowed(ByVal t As Type) As Boolean
            If t.HasElementType Then Return IsAllowed(t.GetElementType)
            If t.IsConstructedGenericType Then Return IsAllowed(t.GetGenericTypeDefinition) AndAlso Array.TrueForAll(t.GetGenericArguments, AddressOf IsAllowed)
            Return t.IsPrimitive OrElse t.Assembly Is GetType(SavedTypesBinder).Assembly OrElse Array.IndexOf(Allowed, t) >= 0
        End Function
    End Class

    Enum ErrorMessages
        None = 0
        Loading = 1
        Saving = 2
        Deleting = 4
        ChangingACL = 8
        All = 15
    End Enum

End Class
