' Stand-in for the host program's Syvoza.slCaisse library (see README).
Imports Syvoza.slConnect

Namespace slCaisse

    ''' <summary>The figures of one till, from its Caisse row and the stand-in tables CaisseInfo,
    ''' CaisseCB and CaisseAvoir.</summary>
    Public Class cCaisseInfo
        Private ReadOnly _idCaisse As Integer
        Private ReadOnly _avEmis As New Dictionary(Of String, Decimal)
        Private ReadOnly _avUtils As New Dictionary(Of String, Decimal)

        Public isClosed As Boolean
        Public dateCaisse As Date
        Public CATTC, CAHT, TVA, esp, chq, depenses As Decimal
        ''' <summary>Card total by card type.</summary>
        Public ReadOnly hashCB As New Dictionary(Of String, Decimal)

        Public Sub New(ByVal idCaisse As Integer)
            _idCaisse = idCaisse
        End Sub

        Public Sub ProcessFullData()
            dateCaisse = CDate(Db.Rows("SELECT date FROM Caisse WHERE id = @p0", _idCaisse)(0)(0))
            For Each r In Db.Rows("SELECT cloturee, CATTC, CAHT, TVA, esp, chq, depenses FROM CaisseInfo WHERE idCaisse = @p0", _idCaisse)
                isClosed = CBool(r(0))
                CATTC = CDec(r(1))
                CAHT = CDec(r(2))
                TVA = CDec(r(3))
                esp = CDec(r(4))
                chq = CDec(r(5))
                depenses = CDec(r(6))
            Next
            For Each r In Db.Rows("SELECT typeCB, montant FROM CaisseCB WHERE idCaisse = @p0", _idCaisse)
                hashCB(CStr(r(0))) = CDec(r(1))
            Next
            ' Issued credit notes are stored with negative values, used ones with positive values.
            For Each r In Db.Rows("SELECT numero, valeur, emis FROM CaisseAvoir WHERE idCaisse = @p0", _idCaisse)
                Dim list = If(CBool(r(2)), _avEmis, _avUtils)
                list(CStr(r(0))) = CDec(r(1))
            Next
        End Sub

        ''' <summary>Credit notes issued by the till, with their values.</summary>
        Public Function GetAvAcEmis() As Dictionary(Of String, Decimal)
            Return _avEmis
        End Function

        ''' <summary>Credit notes used at the till, with their values.</summary>
        Public Function GetAvAcUtils() As Dictionary(Of String, Decimal)
            Return _avUtils
        End Function
    End Class

End Namespace
