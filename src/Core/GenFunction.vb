Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.Hosting
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Core
    Public Class GenFunction
        ''' <summary>
        ''' One lock for the whole process, so concurrent requests append whole entries to the log
        ''' file without interleaving.
        ''' </summary>
        Private Shared ReadOnly LogLock As New Object

        Public Function ConvertToDate(ByVal sText As String, ByRef dtValue As Date, ByVal sFormat As String) As Boolean
            ' Parsing is exact and culture-invariant, so "15/12/2026" with "dd/MM/yyyy" succeeds,
            ' while "2026-12-15" returns False and leaves dtValue at Date.MinValue.
            Return Date.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue)
        End Function

        ''' <summary>A format without a date part gives that time today.</summary>
        Public Function ConvertToTime(ByVal sText As String, ByRef dtValue As Date, ByVal sFormat As String) As Boolean
            ' For example, "02:30 PM" with "hh:mm tt" gives today's date at 14:30.
            Return ConvertToDate(sText, dtValue, sFormat)
        End Function

        Public Sub AddToLogFile(ByVal sMessage As String, ByVal ex As Exception, ByVal sInfo1 As String, ByVal sInfo2 As String)
            Dim sFolder As String = HostingEnvironment.MapPath("~/App_Data")
            SyncLock LogLock
                ' CreateDirectory does nothing when the folder already exists, so a first write
                ' still works.
                Directory.CreateDirectory(sFolder)
                ' Each entry is one line, with the timestamp day first; ex must not be Nothing,
                ' because its ToString is called.
                File.AppendAllText(Path.Combine(sFolder, "ErrorLog.txt"), Date.Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & sMessage & " " & ex.ToString() & Environment.NewLine)
            End SyncLock
        End Sub

        ''' <summary>Runs the script once the page's elements exist; with bOnReady it waits for document ready.</summary>
        Public Sub RunScript(ByVal oPage As Page, ByVal sScript As String, ByVal bOnReady As Boolean)
            If bOnReady Then sScript = "$(function(){" & sScript & "});"
            ' A fresh key for each call keeps every script, because a second registration under
            ' the same type and key would be ignored.
            oPage.ClientScript.RegisterStartupScript(GetType(GenFunction), Guid.NewGuid().ToString(), sScript, True)
        End Sub

        Public Sub CheckSession()
            Dim oContext As HttpContext = HttpContext.Current
            ' Convert.ToString turns a missing session value into "", so a lost session and an
            ' empty code both redirect.
            If Convert.ToString(oContext.Session("UserCode")) = "" Then
                ' Redirect with one argument ends the response, so the rest of the page does not
                ' run.
                oContext.Response.Redirect("~/ErrorForm.aspx?Message=Session Expired.")
            End If
        End Sub
    End Class
End Namespace
