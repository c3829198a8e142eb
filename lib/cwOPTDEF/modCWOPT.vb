Imports System.Globalization
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>Image numbers of the main window's feedback list (ShowFeedback's ImageNo, indexes into ilListView).</summary>
Public Module cwConst
    Public Const NORMAL As Integer = 0
    ''' <summary>The warning image the main window adds last (I_Critical2); no literal uses it.</summary>
    Public Const WARNING As Integer = 37
    ''' <summary>The error image: always shown, and the tag WarnImportErrors looks for.</summary>
    Public Const ERR As Integer = 7
End Module

Public Module Enumerations
    ''' <summary>Feedback images of the build steps.</summary>
    Public Enum CWBuildOps As Integer
        ' both are shown with text 1115 "update completed", like the other finished updates
        BuildResumed = 8
        BuildCancelledByVisFilter = 8
    End Enum
End Module

''' <summary>Keeps options in the registry: HKEY_CURRENT_USER\Software\CircuitWorks\&lt;section&gt;, one text value per option.</summary>
Public Module modCWOPT

    Friend Const RegistryRoot As String = "Software\CircuitWorks\"

    Friend Function OpenSection(ByVal section As clsOptions.RegOption, ByVal writable As Boolean) As RegistryKey
        Dim path As String = RegistryRoot & section.ToString()
        Return If(writable, Registry.CurrentUser.CreateSubKey(path), Registry.CurrentUser.OpenSubKey(path))
    End Function

    ' Every public read/write property the class itself declares is one stored value.
    Private Function StoredProperties(ByVal obj As Object, ByVal skip() As String) As IEnumerable(Of PropertyInfo)
        Return From p In obj.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
               Where p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso Array.IndexOf(skip, p.Name) < 0
    End Function

    Friend Sub SaveProperties(ByVal obj As Object, ByVal key As RegistryKey, ParamArray skip() As String)
        For Each p In StoredProperties(obj, skip)
            key.SetValue(p.Name, Convert.ToString(p.GetValue(obj, Nothing), CultureInfo.InvariantCulture))
        Next
    End Sub

    ''' <summary>Sets each property that has a stored value; a missing or unreadable value keeps the property's default.</summary>
    Friend Sub LoadProperties(ByVal obj As Object, ByVal key As RegistryKey, ParamArray skip() As String)
        If key Is Nothing Then Return
        For Each p In StoredProperties(obj, skip)
            Dim text As String = TryCast(key.GetValue(p.Name), String)
            If text Is Nothing Then Continue For
            Try
                Dim t As Type = p.PropertyType
                p.SetValue(obj, If(t.IsEnum, [Enum].Parse(t, text, True), Convert.ChangeType(text, t, CultureInfo.InvariantCulture)), Nothing)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
            End Try
        Next
    End Sub

    ''' <summary>Callers append file names straight to folders, so a folder ends with a separator.</summary>
    Friend Function AsFolder(ByVal folder As String) As String
        If String.IsNullOrEmpty(folder) OrElse folder.EndsWith("\") OrElse folder.EndsWith("/") Then Return If(folder, "")
        Return folder & IO.Path.DirectorySeparatorChar
    End Function

End Module
