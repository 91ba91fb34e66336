Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports MySqlConnector

' Calls the running site as a browser does, keeping its session cookie.
Public Class Browser
    Private ReadOnly Cookies As New CookieContainer

    Public Function GetPage(ByVal sPathAndQuery As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create("http://127.0.0.1:8080/" & sPathAndQuery), HttpWebRequest)
        request.CookieContainer = Cookies
        Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub SignIn(ByVal sUserCode As String, ByVal sHoCode As String)
        GetPage("SignIn.ashx?UserCode=" & Uri.EscapeDataString(sUserCode) & "&HoCode=" & Uri.EscapeDataString(sHoCode))
    End Sub

    Public Function Ask(ByVal sQuery As String) As String
        Return GetPage("PAssessment/PAssessmentAjax.aspx?" & sQuery)
    End Function

    Public Shared Function SignedIn(Optional ByVal sHoCode As String = "H1") As Browser
        Dim browser As New Browser
        browser.SignIn("TESTER", sHoCode)
        Return browser
    End Function

    ' The table rows of a page that hold the given text.
    Public Shared Function RowsWith(ByVal sPage As String, ByVal sText As String) As String()
        Return Regex.Split(sPage, "<tr").Where(Function(row) row.Contains(sText)).ToArray()
    End Function
End Class

' Makes the rows that a test needs, with codes of its own.
Public Module Rows
    Public Sub Insert(ByVal sSql As String, ByVal ParamArray Values() As Object)
        Using con As New MySqlConnection("Server=127.0.0.1;Port=3307;Database=cas;User ID=cas;Password=cas")
            Using cmd As New MySqlCommand(sSql, con)
                For i As Integer = 0 To Values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function NewCode() As String
        Return Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ' A patient numbered with ten digits, the first two zeros; Mr., male, born 03/02/1980, aged 46 years 10 months 12 days.
    Public Function NewPatient(ByVal sName As String) As String
        Dim sPtNo As String = "00" & CStr(Math.Abs(Guid.NewGuid().GetHashCode()) Mod 90000000 + 10000000)
        Insert("INSERT INTO PATIENT (PT_NO, PTC_TITLE, PTC_PTNAME, PTC_SEX, PTD_DOB, PTN_YEARAGE, PTN_MONTHAGE, PTN_DAYAGE, PTC_MOBILE)" &
               " VALUES (@p0, 'Mr.', @p1, 'M', @p2, 46, 10, 12, '9845012345')", sPtNo, sName, New Date(1980, 2, 3))
        Return sPtNo
    End Function
End Module
