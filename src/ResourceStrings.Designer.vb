Imports System.Globalization
Imports System.Resources

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module ResourceStrings

    Private resourceManagerCache As ResourceManager

    Private resourceCulture As CultureInfo

    Friend Function GetResourceManager() As ResourceManager
        If Object.ReferenceEquals(resourceManagerCache, Nothing) Then
            Dim temp As ResourceManager = New ResourceManager(EncodedStrings.LoadString(-503801090), GetType(ResourceStrings).Assembly)
            resourceManagerCache = temp
        End If
        Return resourceManagerCache
    End Function

    Friend Function GetCulture() As CultureInfo
        Return resourceCulture
    End Function

    Friend Sub SetCulture(ByVal value As CultureInfo)
        resourceCulture = value
    End Sub

    Friend Function GetFirstMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801318), resourceCulture)
    End Function

    Friend Function GetSecondMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801304), resourceCulture)
    End Function

    Friend Function GetThirdMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801285), resourceCulture)
    End Function

    Friend Function GetFourthMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801269), resourceCulture)
    End Function

    Friend Function GetFifthMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801255), resourceCulture)
    End Function

    Friend Function GetSixthMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801240), resourceCulture)
    End Function

    Friend Function GetSeventhMessage() As String
        Return GetResourceManager().GetString(EncodedStrings.LoadString(-503801224), resourceCulture)
    End Function
End Module
