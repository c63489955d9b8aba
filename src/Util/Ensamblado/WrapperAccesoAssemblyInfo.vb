#Region "Imports"

Imports WpfHash2012Gui.Util.Ensamblado

Imports System
Imports System.Globalization
Imports System.IO
Imports System.Diagnostics ' Debug, FileVersionInfo
Imports System.Security ' Permissions 
Imports System.Security.Permissions
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Markup

#End Region

Namespace Util.Ensamblado

''' <summary>
''' Acceso a la información de versión de un ensamblado
''' </summary>
Public Class WrapperAccesoAssemblyInfo : Implements IDisposable

#Region "Atributos privados"

    ''' <summary>
    ''' Ensamblado (en ejecución)
    ''' </summary>
    Private _ensambladoEnEjecucion As [Assembly] = Nothing

    Private _fileVersionInfo As FileVersionInfo = Nothing

#End Region ' Atributos de clase 

#Region "Constructores"

    ''' <summary>
    ''' Constructor: 
    ''' Creación de un WrapperAccesoAssemblyInfo y vinculación con el ensamblado 
    ''' en ejecución.
    ''' </summary>
    Public Sub New()
        Me.New([Assembly].GetExecutingAssembly())
    End Sub ' New

    ''' <summary>
    ''' Constructor de WrapperAccesoAssemblyInfo
    ''' </summary>
    ''' <param name="ensambladoEnEjecucion">
    ''' Parámetro con el ensamblado a procesar.
    ''' </param>
    Public Sub New(ensambladoEnEjecucion As Reflection.Assembly)

        _ensambladoEnEjecucion = ensambladoEnEjecucion

        Try

            ' Obtengo el objeto File Version Info con la información de version
            If (_fileVersionInfo Is Nothing) Then
                _fileVersionInfo = FileVersionInfo.GetVersionInfo(_ensambladoEnEjecucion.Location)
            End If

        Catch ex As Exception

            Throw

        End Try

    End Sub ' New

#End Region ' Constructores

#Region "Acceso a los datos: sin almacenamiento interno"

    Public Function AccesoFileVersionInfo() As FileVersionInfo

        Try

            If (_fileVersionInfo Is Nothing) Then
                _fileVersionInfo = FileVersionInfo.GetVersionInfo(_ensambladoEnEjecucion.Location)
            End If

        Catch ex As Exception

            Throw

        End Try

        Return _fileVersionInfo

    End Function

    ''' <summary>
    ''' Obtiene el "ProductName" del ensamblado actual
    ''' </summary>
    ''' <returns>
    ''' Caden de caracteres con el "ProductName" del ensamblado en ejecución
    ''' </returns>
    Public Function ProductName() As String
        Return AccesoFileVersionInfo().ProductName
    End Function ' ProductName
    ''' <summary>
    ''' Obtiene la información del "AssemblyTitle"
    ''' </summary>
    ''' <returns>
    ''' Cadena de caracteres con la información del "AssemblyTitle"
    ''' </returns>
    Public Function AssemblyTitle() As String

        ' Devolver el AssemblyTitle
        Dim assemblyTitleStr As String = AccesoFileVersionInfo().FileDescription

        ' Recoger las alternativas
        If (String.IsNullOrWhiteSpace(assemblyTitleStr)) Then
            assemblyTitleStr = AccesoFileVersionInfo().ProductName
        End If
        If (String.IsNullOrWhiteSpace(assemblyTitleStr)) Then
            assemblyTitleStr = AccesoFileVersionInfo().InternalName
        End If
        If (String.IsNullOrWhiteSpace(assemblyTitleStr)) Then
            assemblyTitleStr = AccesoFileVersionInfo().OriginalFilename
        End If

        Return assemblyTitleStr

    End Function ' AssemblyTitle

    ''' <summary>
    ''' Devuelve la descripción del ensamblado
    ''' </summary>
    ''' <returns>
    ''' Cadena de caracteres con la información de la descripción del ensamblado
    ''' </returns>
    Public Function AssemblyDescription() As String


        Return AccesoFileVersionInfo().Comments

    End Function

    Public Function AssemblyCompany() As String

        Return AccesoFileVersionInfo().CompanyName

    End Function ' AssemblyCompany

    Public Function CompanyName() As String
        Return AssemblyCompany() ' Alias 
    End Function ' CompanyName

    Public Function AssemblyCopyright() As String

        Return AccesoFileVersionInfo().LegalCopyright

    End Function ' "AssemblyCopyright"

    ''' <summary>
    ''' Obtiene la marca registrada del ensamblado
    ''' </summary>
    ''' <returns>
    ''' Cadena de caracteres con la marca registrada del ensamblado.
    ''' </returns>
    Public Function AssemblyTrademark() As String
        Return AccesoFileVersionInfo().LegalTrademarks
    End Function ' AssemblyTrademark

    ''' <summary>
    ''' Obtiene el fichero del ensamblado procesado.
    ''' </summary>
    ''' <returns>
    ''' Devuelve el nombre del fichero del ensamblado así como su ruta
    ''' </returns>
    Public Function EjecutableToFileInfo() As FileInfo
        Return New FileInfo(_ensambladoEnEjecucion.Location)
    End Function ' EjecutableToFileInfo

    Public Function ProductVersion() As String
        Return AccesoFileVersionInfo().ProductVersion
    End Function ' "ProductVersion"

    Public Function AssemblyFileVersion() As String

        Return AccesoFileVersionInfo().FileVersion

    End Function ' "AssemblyFileVersion"

    Public Function AssemblyFileVersionFileMajorPart() As String

        Return AccesoFileVersionInfo().FileMajorPart.ToString(CultureInfo.CurrentCulture)

    End Function ' AssemblyFileVersionFileMajorPart

    Public Function AssemblyFileVersionFileMinorPart() As String

        Return AccesoFileVersionInfo().FileMinorPart.ToString(CultureInfo.CurrentCulture)

    End Function ' AssemblyFileVersionFileMinorPart

    Public Function AssemblyFileVersionFileBuildPart() As String

        Return AccesoFileVersionInfo().FileBuildPart.ToString(CultureInfo.CurrentCulture)

    End Function ' "AssemblyFileVersionFileBuildPart"

    Public Function AssemblyFileVersionFilePrivatePart() As String

        Return AccesoFileVersionInfo().FilePrivatePart.ToString(CultureInfo.CurrentCulture)

    End Function ' AssemblyFileVersionFilePrivatePart

#End Region ' Acceso a los atributos de clase 

#Region "Acciones y herramientas"

    Public Function ToStringVersionDosCifras() As String
        Return String.Format(CultureInfo.CurrentCulture, "V.: {0}.{1}", AssemblyFileVersionFileMajorPart(), AssemblyFileVersionFileMinorPart())
    End Function ' ToStringVersionDosCifras

    Public Function ToStringVersionCuatroCifras() As String
        Return String.Format(CultureInfo.CurrentCulture, "V.: {0}.{1}.{2}.{3}", AssemblyFileVersionFileMajorPart(), AssemblyFileVersionFileMinorPart(), AssemblyFileVersionFileBuildPart(), AssemblyFileVersionFilePrivatePart())
    End Function ' ToStringVersionCuatroCifras

    Public Function ToInforme() As String
        Dim informe As String

        Using sw As New StringWriter(CultureInfo.CurrentCulture)

            sw.WriteLine(" ")
            sw.WriteLine("------------------------------------")
            sw.WriteLine(" ### Informacion del AssemblyInfo ###")
            sw.WriteLine("{0,-16} [{1,-20}Z]", "Fecha UTC ", DateTime.UtcNow)
            sw.WriteLine("{0,-16} [{1}]", "Fecha local ", DateTime.Now.ToString("F"))

            sw.WriteLine(" ")
            sw.WriteLine("{0,-16} [{1}]", "AssemblyTitle", AssemblyTitle())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyDescription", AssemblyDescription())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyCompany", AssemblyCompany())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyCopyright", AssemblyCopyright())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyTrademark", AssemblyTrademark())
            sw.WriteLine("{0,-16} [{1}]", "EjecutableToFileInfo", EjecutableToFileInfo().Name)

            sw.WriteLine(" ")
            sw.WriteLine("{0,-16} [{1}]", "AssemblyFileVersion", AssemblyFileVersion())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyFileVersionFileMajorPart", AssemblyFileVersionFileMajorPart())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyFileVersionFileMinorPart", AssemblyFileVersionFileMinorPart())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyFileVersionFileBuildPart", AssemblyFileVersionFileBuildPart())
            sw.WriteLine("{0,-16} [{1}]", "AssemblyFileVersionFilePrivatePart", AssemblyFileVersionFilePrivatePart())

            sw.WriteLine(" ")
            sw.WriteLine("{0,-16} [{1}]", "ToStringVersionDosCifras", ToStringVersionDosCifras())
            sw.WriteLine("{0,-16} [{1}]", "ToStringVersionCuatroCifras", ToStringVersionCuatroCifras())

            sw.WriteLine(" ")
            sw.WriteLine("' / Eof informe ")
            sw.WriteLine(" ")

            sw.Flush()

            informe = sw.ToString()

        End Using

        Return informe

    End Function ' ToInforme

#End Region ' Acciones y herramientas

#Region "Métodos de DISPOSE "

    Private Sub DisposeObjetosAdministrados()

        ' Liberar objetos administrados 
        If (Not _fileVersionInfo Is Nothing) Then
            _fileVersionInfo = Nothing
        End If

        If (Not _ensambladoEnEjecucion Is Nothing) Then
            _ensambladoEnEjecucion = Nothing
        End If

    End Sub ' DisposeObjetosAdministrados

#End Region ' Métodos de DISPOSE 

#Region "IDisposable Support"

    Private _isDisposed As Boolean
    Public Property IsDisposed() As Boolean
        Get
            Return _isDisposed
        End Get
        Private Set(value As Boolean)
            _isDisposed = value
        End Set
    End Property ' IsDisposed

    ' Destructor
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

    ' Este código lo agrega Visual Basic para implementar .Dispose patrón correctamente.
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

    End Sub ' Dispose 

    Protected Overridable Sub Dispose(quienLLama As Boolean)
        If (IsDisposed) Then
            Return
        End If
        Try
            If (quienLLama) Then
                ' Liberar objetos administrados
                DisposeObjetosAdministrados()
            End If
        Finally
            IsDisposed = True
            GC.SuppressFinalize(Me)
        End Try

    End Sub ' Dispose

#End Region

End Class ' WrapperAccesoAssemblyInfo

''' <summary>
''' Envoltorio de un número de versión
''' </summary>
''' <remarks>
''' Inspirado en el trabajo del GlobalAssemblyInfo de la referencia que se 
''' indica a continuación:
''' <see cref="http://www.codeproject.com/Articles/602519/Easy-access-to-Assembly-Information-within-your-a"/>
''' http://www.codeproject.com/Articles/602519/Easy-access-to-Assembly-Information-within-your-a
''' </remarks>
<Serializable()> _
Friend Class WrapperVersionInfo : Implements IDisposable


#Region "Properties: 'atributos de clase públicos'"


    Private _versionInterna As Version = Nothing

    Public ReadOnly Property Version() As Version
        Get
            Return _versionInterna
        End Get
    End Property ' Version
#End Region ' Properties


#Region "Constructores"

    Public Sub New(major As Integer, minor As Integer, build As Integer, revision As Integer)

        If (major < 0) Then
            major = 0
        End If
        If (minor < 0) Then
            minor = 0
        End If
        If (build < 0) Then
            build = 0
        End If
        If (revision < 0) Then
            revision = 0
        End If
        _versionInterna = New Version(major, minor, build, revision)

    End Sub


    Public Sub New(version As Version)
        Me.New(version.Major, version.Minor, version.Build, version.Revision)
    End Sub

    Public Sub New(version As String)

        Try
            _versionInterna = New Version(version)
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region ' Constructores

#Region "Acciones y herramientas"
    Public Function ToStringVersionDosCifras() As String
        Return String.Format(CultureInfo.CurrentCulture, "V.: {0}.{1}", _versionInterna.Major, _versionInterna.Minor)
    End Function ' ToStringVersionDosCifras

    Public Function ToStringVersionCuatroCifras() As String
        Return String.Format(CultureInfo.CurrentCulture, "V.: {0}.{1}.{2}.{3}", _versionInterna.Major, _versionInterna.Minor, _versionInterna.Build, _versionInterna.Revision)
    End Function ' ToStringVersionCuatroCifras

    ''' <summary>
    ''' Imprimir la versión completa
    ''' </summary>
    ''' <returns>
    ''' Devuelve la cadena de texto con la versión
    ''' </returns>
    Public Overrides Function ToString() As String
        Return _versionInterna.ToString()
    End Function ' ToString

    Private Sub DisposeObjetosAdministrados()
        ' Liberar objetos administrados 
        If (Not _versionInterna Is Nothing) Then
            _versionInterna = Nothing
        End If
    End Sub ' DisposeObjetosAdministrados

#End Region ' Acciones y herramientas

#Region "IDisposable Support"

    Private _isDisposed As Boolean
    Public Property IsDisposed() As Boolean
        Get
            Return _isDisposed
        End Get
        Private Set(value As Boolean)
            _isDisposed = value
        End Set
    End Property ' IsDisposed

    ' Destructor
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub ' Finalize

    ' Este código lo agrega Visual Basic para implementar .Dispose patrón correctamente.
    Public Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

    End Sub ' Dispose 

    Protected Overridable Sub Dispose(quienLLama As Boolean)
        If (IsDisposed) Then
            Return
        End If
        Try
            If (quienLLama) Then
                ' Liberar objetos administrados
                DisposeObjetosAdministrados()
            End If
        Finally
            IsDisposed = True
            GC.SuppressFinalize(Me)
        End Try

    End Sub ' Dispose

#End Region

End Class

End Namespace
