' Describes one fixed-length accounting line for the FileHelpers engine. Each public field becomes
' a column of the stated width, laid out in declaration order, so the 36 widths add up to 1023
' characters per line. Dates are written as ddMMyyyy, some fields are right-aligned, and many
' fields carry fixed defaults. CheckAndComplete is meant to run before a record is written: it
' rejects incomplete lines and fills the fields that depend on TypeCompte.
Imports FileHelpers

<FixedLengthRecord()> _
Friend Class FormatEcriture

    <FieldFixedLength(3)> _
    Public CodeJournal As String
    <FieldFixedLength(8), FieldConverter(ConverterKind.Date, "ddMMyyyy")> _
    Public DateMouvement As Date
    <FieldFixedLength(2)> _
    Public TypePiece As String
    <FieldFixedLength(17)> _
    Public CompteGeneral As String
    <FieldFixedLength(1)> _
    Public TypeCompte As String
    <FieldFixedLength(17)> _
    Public AuxiliaireOuSection As String
    <FieldFixedLength(35)> _
    Public RefInterne As String
    <FieldFixedLength(35)> _
    Public Libelle As String
    <FieldFixedLength(3), FieldAlign(AlignMode.Right)> _
    Public ModePaiement As String
    <FieldFixedLength(8), FieldConverter(ConverterKind.Date, "ddMMyyyy")> _
    Public DateEcheance As Date
    <FieldFixedLength(1)> _
    Public SensMouvement As String
    ''' <summary>
    ''' Montant1 is the only field typed as a number. The converter writes it with a comma as
    ''' decimal separator and pads it on the left to 20 characters, while Montant2 and Montant3 stay
    ''' raw strings.
    ''' </summary>
    <FieldFixedLength(20), FieldAlign(AlignMode.Right), FieldConverter(ConverterKind.Decimal, ",")> _
    Public Montant1 As Decimal
    <FieldFixedLength(1)> _
    Public TypeEcriture As String = "N"
    <FieldFixedLength(8)> _
    Public NumeroPiece As String = ""
    <FieldFixedLength(3)> _
    Public CodeDevise As String = ""
    <FieldFixedLength(10)> _
    Public TauxDevise As String = ""
    <FieldFixedLength(3)> _
    Public CodeMontant As String = "E--"
    <FieldFixedLength(20)> _
    Public Montant2 As String = ""
    <FieldFixedLength(20)> _
    Public Montant3 As String = ""
    <FieldFixedLength(3)> _
    Public Etablissement As String = "800"
    <FieldFixedLength(2)> _
    Public Axe As String = ""
    <FieldFixedLength(2), FieldAlign(AlignMode.Right)> _
    Public numEcheance As Integer = 0
    <FieldFixedLength(35)> _
    Public RefExterne As String = ""
    <FieldFixedLength(8), FieldConverter(ConverterKind.Date, "ddMMyyyy")> _
    Public DateRefExterne As Date
    <FieldFixedLength(8), FieldConverter(ConverterKind.Date, "ddMMyyyy")> _
    Public DateCreation As Date = Now
    <FieldFixedLength(3)> _
    Public CodeSociete As String = "001"
    <FieldFixedLength(17)> _
    Public CodeAffaire As String
    <FieldFixedLength(8), FieldConverter(ConverterKind.Date, "ddMMyyyy")> _
    Public DateTauxDevise As Date
    <FieldFixedLength(3), FieldAlign(AlignMode.Right)> _
    Public EcrANouveau As String = "N"
    <FieldFixedLength(20), FieldAlign(AlignMode.Right)> _
    Public Qte1 As String = "0,0000"
    <FieldFixedLength(20), FieldAlign(AlignMode.Right)> _
    Public Qte2 As String = "0,0000"
    <FieldFixedLength(41)> _
    Public Dummy1 As String
    <FieldFixedLength(1)> _
    Public TvaEncaissement As String = "-"
    <FieldFixedLength(6)> _
    Public TVAInfo As String = "FRANOR"
    ''' <summary>
    ''' This 628-character filler keeps EtatLettrage in the last three positions of the
    ''' 1023-character line; changing any width shifts every column after it.
    ''' </summary>
    <FieldFixedLength(628)> _
    Public Dummy2 As String = ""
    <FieldFixedLength(3)> _
    Public EtatLettrage As String = ""

    Public Function CheckAndComplete() As Boolean
        ' DateMouvement = Nothing compares against the default Date, so an unset movement date
        ' fails the check. A zero Montant1 also fails, so zero-amount lines are never accepted.
        If CodeJournal Is Nothing OrElse DateMouvement = Nothing OrElse _
            TypePiece Is Nothing OrElse CompteGeneral Is Nothing OrElse _
            SensMouvement Is Nothing OrElse Montant1 = 0 OrElse _
            TypeEcriture Is Nothing OrElse CodeMontant Is Nothing Then
            Return False
        End If
        ' Accounts of type A or X need an auxiliary or section code; for other types
        ' AuxiliaireOuSection may stay Nothing.
        If (TypeCompte = "A" Or TypeCompte = "X") And AuxiliaireOuSection Is Nothing Then
            Return False
        End If
        ' Completer automatiquement une ligne de type "Axe" si necessaire
        If TypeCompte = "A" Then
            Axe = "A1"
        End If
        If TypeCompte = "X" Then
            numEcheance = 1
        End If
        Return True
    End Function

End Class
