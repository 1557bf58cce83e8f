Imports Oracle.DataAccess.Client

Namespace Global.clsSNAME

    Public Class mclsSNAME

        Public Structure udtSNAME
            Public mintKAISYA As Integer
            Public mintMAIN As Integer
            Public mlngSUB As Long
            Public mdecVALUE1 As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' One element: the caller sets KAISYA, MAIN and SUB on element 0, calls fncその他名_get, then
        ''' reads mdecVALUE1 from the same element.
        ''' </summary>
        Public mudtSNAME(0) As udtSNAME

        '------------------------------------------------------------------------------
        '名称マスタ（SNAME）を KAISYA・MAIN・SUB で読む　無い時は False
        '------------------------------------------------------------------------------
        Public Function fncその他名_get() As Boolean
            ' With on an array element works on the element itself, so the value assigned below
            ' lands in the array and not in a copy.
            With mudtSNAME(0)
                Dim dtrRow As DataRow = mobjcommDB.fncGetRow(mcnnMate, "SELECT VALUE1 FROM SNAME WHERE KAISYA = :P0 AND MAIN = :P1 AND SUB = :P2",
                                                             .mintKAISYA, .mintMAIN, .mlngSUB)
                If dtrRow Is Nothing Then Return False
                ' On False, mdecVALUE1 keeps its previous value. A NULL VALUE1 makes CDec throw,
                ' and nothing here catches it.
                .mdecVALUE1 = CDec(dtrRow("VALUE1"))
            End With
            Return True
        End Function

    End Class

End Namespace
