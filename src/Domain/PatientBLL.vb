Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        ''' <summary>
        ''' Aliasing PtAddress as AddressAll names the result column AddressAll.
        ''' </summary>
        Private Const DefaultColumns As String = "PtNo, PtFullName, PtAddress AS AddressAll, PtGender, PtDOB, PtMobile, PtEmail, " &
            "PtNationality, PtNationalId, PtServiceNo, PTPHOTO, PTC_PTFLAG"

        ' A patient number is letters followed by digits, 10 characters in all: the letters are
        ' upper-cased and the digits zero-padded on the left ("op42" gives "OP00000042").
        Public Function PatientNumberConvert(ByVal sText As String) As String
            Dim sNumber As String = sText.Trim().ToUpper()
            ' Up to nine letters and then at least one digit, with nothing else; "x-1" fails
            ' because of the hyphen, so it comes back only trimmed and upper-cased as "X-1".
            Dim mNumber As Match = Regex.Match(sNumber, "^([A-Z]{0,9})([0-9]+)$")
            If mNumber.Success Then
                ' The digits are padded to 10 minus the letter count: "77" has no letters, so it
                ' becomes "0000000077". Digits already longer than that width are left whole.
                Return mNumber.Groups(1).Value & mNumber.Groups(2).Value.PadLeft(10 - mNumber.Groups(1).Value.Length, "0"c)
            End If
            Return sNumber
        End Function

        ' The patients that meet every condition; "" for sOrderBy or sColumns means patient-number
        ' order and the grid's columns.
        Public Function RetrieveAsDt(ByVal oCriteria As Criteria, ByVal sOrderBy As String, ByVal sColumns As String) As DataTable
            Dim dtPatients As New DataTable
            Using cnPatients As New MySqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString),
                  cmdPatients As New MySqlCommand()
                Dim sWhere As String = ""
                ' Each condition becomes "Field Op @pN" with its value bound as a parameter. The
                ' first condition's Conjunction is skipped, so two conditions give "A LIKE @p0 AND
                ' B = @p1".
                For i As Integer = 0 To oCriteria.Count - 1
                    Dim oCriterion As Criterion = oCriteria(i)
                    Dim oValue As Object = oCriterion.Value
                    ' LIKE in any casing wraps the value in % on both sides, so "555" matches
                    ' anywhere in the column.
                    If oCriterion.Op.ToUpper() = "LIKE" Then oValue = "%" & CStr(oValue) & "%"
                    sWhere &= If(i = 0, "", " " & oCriterion.Conjunction & " ") & oCriterion.Field & " " & oCriterion.Op & " @p" & i
                    cmdPatients.Parameters.AddWithValue("@p" & i, oValue)
                Next
                cmdPatients.Connection = cnPatients
                ' With no conditions there is no WHERE clause, so every patient is returned.
                cmdPatients.CommandText = "SELECT " & If(sColumns = "", DefaultColumns, sColumns) & " FROM Patient" &
                    If(sWhere = "", "", " WHERE " & sWhere) & " ORDER BY " & If(sOrderBy = "", "PtNo", sOrderBy)
                cnPatients.Open()
                ' Errors from the query reach the caller; the Using blocks still close the reader
                ' and the connection.
                Using rdPatients As MySqlDataReader = cmdPatients.ExecuteReader()
                    dtPatients.Load(rdPatients)
                End Using
            End Using
            Return dtPatients
        End Function

    End Class

End Namespace
