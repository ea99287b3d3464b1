Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class OutPatientBLL
        ''' <summary>The visit's token number, "0" when there is none.</summary>
        Public Function GetVisitSerialNo(ByVal sPtNo As String, ByVal sVisitNo As String) As String
            ' With no matching visit, max gives NULL, which COALESCE turns into 0 and then "0";
            ' with several rows, the largest token wins.
            Return Convert.ToString(DBHelper.ExecuteScalar("SELECT COALESCE(max(TOKEN_NO), 0) FROM OP_VISIT WHERE PT_NO = $1 AND VISIT_NO = $2", sPtNo, sVisitNo))
        End Function

        Public Function GetVistDocSession(ByVal sPtNo As String, ByVal sVisitNo As String) As String
            ' A missing visit or a NULL session gives "", because Convert.ToString turns Nothing
            ' or DBNull into an empty string.
            Return Convert.ToString(DBHelper.ExecuteScalar("SELECT DOC_SESSION FROM OP_VISIT WHERE PT_NO = $1 AND VISIT_NO = $2", sPtNo, sVisitNo))
        End Function

        ''' <summary>Queues the row that the TV display shows. "" when it fails.</summary>
        Public Function SendTVDisplay(ByVal sPtNo As String, ByVal sPtName As String, ByVal sTokenNo As String, ByVal sGenderAge As String, ByVal sDocSession As String) As String
            ' Any failure of the insert is caught here, so callers only see "" and never an
            ' exception.
            Try
                DBHelper.ExecuteNonQuery("INSERT INTO TV_DISPLAY (PT_NO, PT_NAME, TOKEN_NO, GENDER_AGE, DOC_SESSION) VALUES ($1, $2, $3, $4, $5)", sPtNo, sPtName, sTokenNo, sGenderAge, sDocSession)
                Return "Sent to TV display"
            Catch ex As Exception
                ' The method name is put in front of the message so the log entry shows where it
                ' came from.
                Call New GenFunction().AddToLogFile("SendTVDisplay: " & ex.Message, ex, "", "")
                Return ""
            End Try
        End Function

        Public Sub EmpanelledPatientAdmit(ByVal oDto As EmpanelledAdmitDto)
            ' STATUS is always written as 'A'. The ten arguments follow the column list in order,
            ' so VSCSlno fills VSC_SLNO.
            DBHelper.ExecuteNonQuery("INSERT INTO EXT_ADMISSION (PT_NO, DO_CODE, REF_DOCODE, STATUS, DAY_AGE, MONTH_AGE, YEAR_AGE, ADMIT_DATE, BED_NO, REMARKS, VSC_SLNO) " &
                                     "VALUES ($1, $2, $3, 'A', $4, $5, $6, $7, $8, $9, $10)", oDto.PT_NO, oDto.DO_CODE, oDto.REF_DOCODE, oDto.DAY_AGE, oDto.MONTH_AGE, oDto.YEAR_AGE, oDto.ADMIT_DATE, oDto.BED_NO, oDto.REMARKS, oDto.VSCSlno)
        End Sub

        Public Sub EmpanelledAdmissionCancel(ByVal oDto As ExternalAdmissionCancel)
            ' EXTSLNO travels as text and is cast in SQL, so a non-numeric value such as "" makes
            ' the cast fail and throws. A pair that matches no row changes nothing and raises no
            ' error.
            DBHelper.ExecuteNonQuery("UPDATE EXT_ADMISSION SET CANCEL_YN = 'Y' WHERE EXT_SLNO = $1::int AND PT_NO = $2", oDto.EXTSLNO, oDto.PT_NO)
        End Sub
    End Class
End Namespace
