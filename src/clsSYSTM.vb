Imports Oracle.DataAccess.Client

Namespace Global.clsSYSTM

    Public Class mclsSYSTM

        Public Structure udtSYSTM
            Public mintKAISYA As Integer
            Public mstrNM As String
            Public mstrZIPCD As String
            Public mstrADDR1 As String
            Public mstrADDR2 As String
            Public mstrTEL As String
            Public mstrFAX As String
            Public mintHADENGYO As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' Unallocated until subシステム_Clear_All. fncシステム_get uses element 0 only, so Clear_All and
        ''' then mintKAISYA must be set first; the ReDim resets element 0 to KAISYA 0 and empty
        ''' strings.
        ''' </summary>
        Public mudtSYSTM() As udtSYSTM

        Public Sub subシステム_Clear_All()
            ReDim mudtSYSTM(0)
        End Sub

        '------------------------------------------------------------------------------
        'システムマスタ（SYSTM）を mudtSYSTM(0).mintKAISYA で読む　無い時は False
        '------------------------------------------------------------------------------
        Public Function fncシステム_get() As Boolean
            ' SELECT * is read by column name below, so SYSTM must have each column named there,
            ' or the DataRow indexer throws.
            Dim dtrRow As DataRow = mobjcommDB.fncGetRow(mcnnMate, "SELECT * FROM SYSTM WHERE KAISYA = :P0", mudtSYSTM(0).mintKAISYA)
            If dtrRow Is Nothing Then Return False
            With mudtSYSTM(0)
                .mstrNM = dtrRow("NM").ToString
                .mstrZIPCD = dtrRow("ZIPCD").ToString
                .mstrADDR1 = dtrRow("ADDR1").ToString
                .mstrADDR2 = dtrRow("ADDR2").ToString
                .mstrTEL = dtrRow("TEL").ToString
                .mstrFAX = dtrRow("FAX").ToString
                ' NULL text columns become "", but a NULL HADENGYO makes CInt throw. On False none
                ' of the fields change.
                .mintHADENGYO = CInt(dtrRow("HADENGYO"))
            End With
            Return True
        End Function

    End Class

End Namespace
