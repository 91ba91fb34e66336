Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Shared page helpers: error logging, the signed-in check, and the conversion of dates and
    ''' gender codes for display.
    ''' </summary>
    Public Class GenFunction
        ' Appends the message and the exception to the log file named by the LogFile setting.
        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sUserCode As String, ByVal sPage As String)
            ' MapPath resolves the configured path against the site, so this only works during a
            ' web request. Outside one, HttpContext.Current is Nothing.
            Dim sPath As String = HttpContext.Current.Server.MapPath(ConfigurationManager.AppSettings("LogFile"))
            ' CreateDirectory does nothing when the folder already exists, so the folder need not
            ' be made beforehand.
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            ' Each entry holds the timestamp, the message and the exception's full text. sUserCode
            ' and sPage are not written.
            File.AppendAllText(sPath, Date.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & sMessage & vbCrLf & ex.ToString & vbCrLf)
        End Sub

        ' The page's own session check: without a signed-in user the answer is "Session Expired." and nothing else runs.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            ' Len of a missing session value is 0, so an absent UserCode and an empty one both
            ' count as not signed in.
            If Len(context.Session("UserCode")) <= 0 Then
                context.Response.Write("Session Expired.")
                ' Response.End stops the request here, so the caller's code after CheckSession
                ' never runs.
                context.Response.End()
            End If
        End Sub

        ''' <summary>
        ''' With the format "dd/MM/yyyy", the text "31-31-2031" fails: the function returns False
        ''' and dDate becomes Date.MinValue.
        ''' </summary>
        Public Function ConvertToDate(ByVal sText As String, ByRef dDate As Date, ByVal sFormat As String) As Boolean
            Return Date.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dDate)
        End Function

        Public Function GetGender(ByVal sCode As Object) As String
            ' Any value other than M, F or T, Nothing included, gives Other.
            Select Case sCode
                Case "M"
                    Return "Male"
                Case "F"
                    Return "Female"
                Case "T"
                    Return "Transgender"
                Case Else
                    Return "Other"
            End Select
        End Function

        Public Function GetDateString(ByVal Value As Object, ByVal sFormat As String) As String
            ' CDate throws on DBNull or unreadable text. The invariant culture keeps each "/" in
            ' sFormat as a plain slash.
            Return CDate(Value).ToString(sFormat, CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
