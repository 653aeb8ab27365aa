' Exports closed cash-register days in a date range into accounting transfer files, two per shop.
' Export queries the registers in the range, groups them by shop, loads each shop's account
' numbers, and for each closed register builds sales-journal lines through CreateVMSLine and
' payment lines through CreateVenteLine. For each shop, a header template from the startup folder
' is copied into the Compta folder, a journal header line is appended, and then the lines are
' written through FileHelpers using the FormatEcriture record layout. Progress and errors collect
' in one message window shown at the end.
Imports System.Text
Imports FileHelpers
Imports Syvoza

''' <summary>
''' Has only shared members, so callers use it without creating an instance.
''' </summary>
Friend Class cExportCaisse

    ''' <summary>
    '''  Exportation de la plupart des données aux formats comptables 
    ''' </summary>
    ''' <param name="beginDate">Date de début d'exportation</param>
    ''' <param name="endDate">Date de fin d'exportation</param>

    Friend Shared Function Export(ByVal beginDate As Date, ByVal endDate As Date) As Boolean
        ' Stays False unless at least one shop gets its two files written, so a run where every
        ' shop is skipped returns False.
        Dim _bRet As Boolean

        Dim _exportDir As String = Application.StartupPath & "\Compta\"

        ' Collects every info, notice and error line across all shops; nothing is shown until the
        ' dialog call after the loop.
        Dim _mess As New slTools.frmExtendedMessage

        ' The data context must stay open for the whole loop, because _caisses is a deferred query
        ' that runs again each time it is enumerated.
        Using _db As New dcCaisseDataContext(slConnect.defs.gDBConfigMgr.cxString)
            Dim _compta As New slCommun.COptCompta
            Dim _caisses = From c In _db.Caisses _
                Where c.date >= beginDate And c.date <= endDate _
                Select idCaisse = c.id, dateCaisse = c.date, idM = c.idMag _
                Order By idM, dateCaisse

            ' Distinct shop ids of the registers in range; only these shops are exported, so a
            ' shop with no register in the range produces no file.
            Dim _idMags = _caisses.Select(Function(c) c.idM).Distinct

            Dim _magasins = From m In _db.FournMags Where (_idMags.Contains(m.id)) Select idMag = m.id, nomMag = m.raison_sociale, compteAux = m.compteAuxiliaire, lblMag = m.libelleCompta

            Dim _libelleMag As String
            For Each _magasin In _magasins
                _mess.AddLine(String.Format("Exportation {0}", _magasin.nomMag), slTools.frmExtendedMessage.MessageLevel.Info)

                ' A shop without an auxiliary account is skipped entirely, because that account is
                ' written on the analytic VMS line.
                If String.IsNullOrEmpty(_magasin.compteAux) Then
                    _mess.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Error, "Le champ 'Compte auxiliaire' pour le magasin {0} n'a pas été renseigné dans Syvoza Admin. Export non effectué", _magasin.nomMag)
                    Continue For
                End If

                ' The accounting label falls back to the company name; it becomes part of the
                ' template names, the output file names and line labels.
                _libelleMag = If(String.IsNullOrEmpty(_magasin.lblMag), _magasin.nomMag, _magasin.lblMag)

                Dim _file = String.Format("{0}\head_vms_{1}.tra", Application.StartupPath, _libelleMag)

                ' Both header templates must exist before any line is built; if one is missing the
                ' shop is skipped and no file is written.
                If Not System.IO.File.Exists(_file) Then
                    _mess.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Error, "Le fichier d'en-tête VMS {0} pas été trouvé. Export non effectué", _file)
                    Continue For
                End If

                Dim _fileVente = String.Format("{0}\head_vente_{1}.tra", Application.StartupPath, _libelleMag)

                If Not System.IO.File.Exists(_fileVente) Then
                    _mess.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Error, "Le fichier d'en-tête ventes {0} pas été trouvé. Export non effectué", _fileVente)
                    Continue For
                End If

                ' Account numbers are looked up per shop by key; card payments later use the card
                ' type itself as the key.
                Dim compteCA = _compta.GetNumCompte(_magasin.idMag, "ca")
                Dim compteCAHT = _compta.GetNumCompte(_magasin.idMag, "caht")
                Dim compteTVA = _compta.GetNumCompte(_magasin.idMag, "tva")
                Dim compteEsp = _compta.GetNumCompte(_magasin.idMag, "esp")
                Dim compteCh = _compta.GetNumCompte(_magasin.idMag, "ch")
                Dim compteAv = _compta.GetNumCompte(_magasin.idMag, "av")
                Dim compteDep = _compta.GetNumCompte(_magasin.idMag, "dep")

                Dim codeVteDed = _compta.GetNumCompte(_magasin.idMag, "vtded")

                Dim VMSlines As New List(Of FormatEcriture)
                Dim VTElines As New List(Of FormatEcriture)

                ' Each pass filters the register query to the current shop; ordering by shop and
                ' date keeps the lines in date order.
                For Each _caisse In From x In _caisses Where x.idM = _magasin.idMag
                    Dim infoCaisse As slCaisse.cCaisseInfo = New slCaisse.cCaisseInfo(_caisse.idCaisse)
                    infoCaisse.ProcessFullData()

                    ' A register that is not closed adds no lines at all, in either file.
                    If infoCaisse.isClosed Then
                        _mess.AddLineFormat("Caisse du {0:dd/MM/yyy} exportée", infoCaisse.dateCaisse)
                    Else
                        _mess.AddLineFormat(slTools.frmExtendedMessage.MessageLevel.Notice, "La caisse du {0:dd/MM/yyy} pour le magasin {1} n'est pas cloturée. Export non effectué", infoCaisse.dateCaisse, _magasin.nomMag)
                        Continue For
                    End If

                    Dim avAcEmis = infoCaisse.GetAvAcEmis
                    Dim avAcUtils = infoCaisse.GetAvAcUtils


                    ' Only positive entries count as received credit notes and only negative ones
                    ' as issued, the issued sum being negated to a positive amount. For example,
                    ' used {20, -5} and issued {-30} give tAvR = 20 and tAvE = 30.
                    Dim tAvR = (From kvp In avAcUtils Where kvp.Value > 0 Select CDbl(kvp.Value)).Sum
                    Dim tAvE = -(From kvp In avAcEmis Where kvp.Value < 0 Select CDbl(kvp.Value)).Sum

                    Dim Ca, CaHT, Tva As Double

                    ' With the option on, revenue is adjusted by credit notes and the tax is
                    ' recomputed from one base rate. For example, CATTC 1000, tAvR 20 and tAvE 30
                    ' give Ca 990; if GetBaseTVA returns 0.2, CaHT is 825 and Tva is 165.
                    If slCommun.defs.gGlobalOptions.ExportComptaAvoirInCA Then

                        Ca = infoCaisse.CATTC + tAvR - tAvE
                        CaHT = Ca / (1 + slCommun.defs.gTVAMgr.GetBaseTVA)
                        Tva = Ca - CaHT
                    Else
                        Ca = infoCaisse.CATTC
                        CaHT = infoCaisse.CAHT
                        Tva = infoCaisse.TVA
                    End If

                    ' Combines the deduced-sales code and the shop label, for example
                    ' "<code>-Nice", and is used as the label on several lines.
                    Dim refInterne As String = String.Format("{0}-{1}", codeVteDed, _libelleMag)

                    ' Type "X" makes the gross revenue a debit with a due date; the other three
                    ' lines are credits, the pre-tax amount appearing once on the general account
                    ' and once as an analytic line carrying the auxiliary account.
                    VMSlines.Add(CreateVMSLine(_caisse.dateCaisse, compteCA, "X", "CD00000000000", refInterne, Ca))
                    VMSlines.Add(CreateVMSLine(_caisse.dateCaisse, compteCAHT, "", "", refInterne, CaHT))
                    VMSlines.Add(CreateVMSLine(_caisse.dateCaisse, compteCAHT, "A", _magasin.compteAux, _magasin.compteAux, CaHT))
                    VMSlines.Add(CreateVMSLine(_caisse.dateCaisse, compteTVA, "", "", refInterne, Tva))

                    ' Running total of all takings for this register, which the closing CA line
                    ' uses as its amount.
                    Dim totalTTC As Double = 0

                    ' One debit line per card type with a non-zero amount; zero amounts are left
                    ' out of both the lines and the total.
                    For Each tCB In infoCaisse.hashCB.Keys
                        If infoCaisse.hashCB(tCB) <> 0 Then
                            totalTTC += infoCaisse.hashCB(tCB)
                            VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, _compta.GetNumCompte(_magasin.idMag, tCB), "", "", String.Format("{0} {1}", tCB, _libelleMag), "CTB", infoCaisse.hashCB(tCB)))
                        End If
                    Next

                    Dim espttc As Double = infoCaisse.esp

                    If espttc <> 0 Then
                        totalTTC += espttc

                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteEsp, "", "", String.Format("Especes {0}", _libelleMag), "ESP", espttc))
                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteEsp, "", "", refInterne, "ESP", espttc))
                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteEsp, " ", "", refInterne, "ESP", espttc))
                    End If

                    If infoCaisse.chq <> 0 Then
                        totalTTC += infoCaisse.chq

                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteCh, "", "", String.Format("Cheque {0}", _libelleMag), "CHQ", infoCaisse.chq))
                    End If

                    ' Credit notes received add to the takings, while issued ones are subtracted.
                    ' For example, 300 by card, 200 cash, 100 cheque, 20 received and 30 issued
                    ' give totalTTC 590.
                    If tAvR <> 0 Then
                        totalTTC += tAvR

                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteAv, "", "", String.Format("Avoir Reçu {0}", _libelleMag), "AVR", tAvR))
                    End If

                    If tAvE <> 0 Then
                        totalTTC -= tAvE

                        ' Type "X" makes the issued credit note a credit, mirroring the received
                        ' one, which is a debit.
                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteAv, "X", "", String.Format("Avoir Emis {0}", _libelleMag), "AVR", tAvE))
                    End If

                    If infoCaisse.depenses <> 0 Then

                        ' The expenses amount is not added to totalTTC.
                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteEsp, " ", "", refInterne, "ESP", infoCaisse.depenses))
                        VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteDep, "", "", String.Format("Depense {0}", _libelleMag), "DEP", infoCaisse.depenses))
                    End If

                    ' The closing line credits the revenue account with totalTTC, which balances
                    ' the payment lines above.
                    VTElines.Add(CreateVenteLine(_caisse.dateCaisse, codeVteDed, compteCA, "X", "CD00000000000", refInterne, "CA", totalTTC))

                Next


                ' Each exported register adds four VMS lines, so an empty list means no closed
                ' register was found for this shop.
                If VMSlines.Count > 0 Then
                    Dim fh As New FileHelperEngine(Of FormatEcriture)

                    ' Names look like vms_<label>_<begin>_<end>.tra, with both dates written as
                    ' yyyyMMdd.
                    Dim dirFile = String.Format("{0}\vms_{1}_{2:yyyyMMdd}_{3:yyyyMMdd}.tra", _exportDir, _libelleMag, beginDate, endDate)

                    ' The template copy must come first: it overwrites any previous output, and
                    ' the journal header and lines are then appended after it.
                    System.IO.File.Copy(_file, dirFile, True)
                    System.IO.File.AppendAllText(dirFile, "***JALVMS  Ventes Magasins                  VTEVMS SIM                 -                                                                                                                                                                                                                                                                                                                                                                                                                  Ventes Magasins  --                 -XX" & vbCrLf)
                    ' WriteString turns the records into text using the FormatEcriture layout;
                    ' Encoding.Default is the system's ANSI code page.
                    System.IO.File.AppendAllText(dirFile, fh.WriteString(VMSlines), Encoding.Default)
                    _mess.AddLineFormat("Le fichier {0} a été exporté.", dirFile)
                    dirFile = String.Format("{0}\vente_{1}_{2:yyyyMMdd}_{3:yyyyMMdd}.tra", _exportDir, _libelleMag, beginDate, endDate)

                    System.IO.File.Copy(_fileVente, dirFile, True)
                    ' The shop prefix is padded or cut to 44 characters so the fixed-width fields
                    ' after it line up in the same columns.
                    Dim entete As String = (String.Concat(" *** JAL851", _magasin.nomMag).PadRight(44).Substring(0, 44) & "OD 851SIM                    -                                                                                                                                                                                                                                                                                                                                                                                                                  St Maximin       --                 --X" & vbCrLf)
                    System.IO.File.AppendAllText(dirFile, entete, Encoding.Default)
                    System.IO.File.AppendAllText(dirFile, fh.WriteString(VTElines), Encoding.Default)
                    _mess.AddLineFormat("Le fichier {0} a été exporté.", dirFile)
                    _bRet = True
                Else
                    _mess.AddLine("Aucune information à exporter", slTools.frmExtendedMessage.MessageLevel.Info)
                End If
                ' A blank line separates each shop's messages in the final dialog.
                _mess.AddLine("", slTools.frmExtendedMessage.MessageLevel.Info)

            Next

            _mess.ShowDialog("Exportation comptable", "Résultat de l'exportation")
        End Using

        Return _bRet
    End Function

    ''' <summary>
    ''' Builds one VMS journal line. Type "X" is a debit with a transfer payment mode, a due date
    ''' and lettering state AL; "A" is a credit with no lettering state; any other type is a credit
    ''' with state RI.
    ''' </summary>
    Private Shared Function CreateVMSLine(ByVal dateCaisse As DateTime, ByVal compte As String, ByVal typeCompte As String, ByVal auxOuSection As String, ByVal lbl As String, ByVal montant As Double) As FormatEcriture
        Dim _lign As New FormatEcriture

        _lign.CodeJournal = "VMS"
        _lign.DateMouvement = dateCaisse
        _lign.TypePiece = "FC"
        _lign.CompteGeneral = compte
        _lign.TypeCompte = typeCompte
        _lign.AuxiliaireOuSection = auxOuSection
        ' Every line gets the same internal reference text, and the lbl argument goes into the
        ' label field.
        _lign.RefInterne = "ticket"
        _lign.Libelle = lbl
        _lign.TvaEncaissement = "X"

        Select Case typeCompte
            Case "X"
                _lign.ModePaiement = "VIR"
                _lign.DateEcheance = dateCaisse
                _lign.SensMouvement = "D"
                _lign.EtatLettrage = "AL"
            Case "A"
                _lign.SensMouvement = "C"
            Case Else
                _lign.SensMouvement = "C"
                _lign.EtatLettrage = "RI"
        End Select

        ' The amount is converted to a money value before the line is completed.
        _lign.Montant1 = slCommun.CV.CMoney(montant)

        ' Runs after every field is set, so it sees the final values of the line.
        _lign.CheckAndComplete()

        Return _lign
    End Function

    ''' <summary>
    ''' Builds one payment line whose journal code is the deduced-sales code. The direction is
    ''' chosen from the type code: "X" and a single space give a credit, and an empty string gives a
    ''' debit.
    ''' </summary>
    Private Shared Function CreateVenteLine(ByVal dateCaisse As DateTime, ByVal vteDed As String, ByVal compte As String, ByVal typeCompte As String, ByVal auxOuSection As String, ByVal lbl As String, ByVal modePaiement As String, ByVal montant As Double) As FormatEcriture
        Dim _lign As New FormatEcriture

        _lign.CodeJournal = vteDed
        _lign.DateMouvement = dateCaisse
        _lign.TypePiece = "OD"
        _lign.CompteGeneral = compte
        _lign.TypeCompte = typeCompte
        _lign.AuxiliaireOuSection = auxOuSection
        _lign.RefInterne = "ticket"
        _lign.Libelle = lbl
        _lign.ModePaiement = modePaiement
        _lign.DateEcheance = dateCaisse

        ' A type code other than these three leaves SensMouvement unset.
        Select Case typeCompte
            Case "X"
                _lign.SensMouvement = "C"
            Case ""
                _lign.SensMouvement = "D"
            Case " "
                _lign.SensMouvement = "C"
        End Select

        _lign.Montant1 = slCommun.CV.CMoney(montant)
        ' Every payment line has due date number 1 and lettering state AL, whatever its type.
        _lign.numEcheance = 1
        _lign.EtatLettrage = "AL"


        _lign.CheckAndComplete()

        Return _lign
    End Function

End Class
