Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' General functions of the EMR pages: dates, the error log and the sign-in gate.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Reads text in the given format into a date. Text that is not such a date leaves
        ''' Date.MinValue, which the data layer takes as no bound.
        ''' </summary>
        Public Function ConvertToDate(ByVal text As String, ByRef result As Date, ByVal format As String) As Boolean
            Return Date.TryParseExact(text, format, CultureInfo.InvariantCulture, DateTimeStyles.None, result)
        End Function

        ''' <summary>
        ''' A date, or date text (dd/MM/yyyy), in the given format; "" for a null. Other text
        ''' comes back as it is.
        ''' </summary>
        Public Function GetDateString(ByVal value As Object, ByVal format As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Dim result As Date
            If TypeOf value Is Date Then
                result = CDate(value)
            ElseIf Not ConvertToDate(value.ToString(), result, "dd/MM/yyyy") Then
                Return value.ToString()
            End If
            Return result.ToString(format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Appends the time, the message, any details and the exception to the log file whose
        ''' path the setting LogFilePath gives.
        ''' </summary>
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal ParamArray details() As String)
            Dim logFile As String = HostingEnvironment.MapPath(ConfigurationManager.AppSettings("LogFilePath"))
            Directory.CreateDirectory(Path.GetDirectoryName(logFile))
            File.AppendAllText(logFile, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " & message & " " &
                               String.Join(" ", details) & Environment.NewLine & ex.ToString() & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Sends a request whose session holds no signed-in user to the sign-in address that the
        ''' setting LoginUrl gives, with the page to return to.
        ''' </summary>
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session Is Nothing OrElse context.Session("UserID") Is Nothing Then
                context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginUrl")) &
                                          "?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl))
            End If
        End Sub
    End Class
End Namespace
