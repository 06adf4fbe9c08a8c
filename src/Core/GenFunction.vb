Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>Functions the pages share: the site's log file and date conversion.</summary>
    Public Class GenFunction
        ' The log file of the site.
        Private Shared ReadOnly LogFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "HKLog.txt")

        Public Sub AddToLogFile(ByVal message As String, Optional ByVal ex As Exception = Nothing)
            Directory.CreateDirectory(Path.GetDirectoryName(LogFile))
            File.AppendAllText(LogFile, Date.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & If(ex Is Nothing, "", " " & ex.ToString.Replace(vbLf, " ")) & Environment.NewLine)
        End Sub

        ''' <summary>True, with the date in result, when the text matches the format exactly.</summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function
    End Class
End Namespace
