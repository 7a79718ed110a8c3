' Writes each record of Grid back to the database through oDados, one record at a time.
' Grava_Grilo looks up prices by Artigo, Moeda and Linha, then either overwrites the first match
' or appends a new row, and passes the table to GravaPrecos with a flag saying which.
' Grava_Grilo_Artigos loads the item by Artigo, copies only its non-null stock-limit cells onto
' the first row, and hands the table to UpdateArtigo_Grilo.
Imports Syncfusion.Grouping
Partial Public Class FrmImportar
    Inherits System.Windows.Forms.Form

    Public Sub Grava_Grilo()

        ' Lê a linha da grelha
        ' Actualiza / Introduz a linha no SQL
        ' Actualiza / Introduz o preço

        Dim oRecord As Record
        Dim tabela As DataTable
        ' Short counters cap the loop at 32767 records, and a larger record count overflows when
        ' it is assigned to i.
        Dim i, a As Short
        Dim Novo_Registo As Boolean = True

        ' With an empty grid, i becomes -1 and the loop body never runs.
        i = Grid.Table.Records.Count - 1

        For a = 0 To i

            oRecord = Grid.Table.Records.Item(a)

            ' Only row 0 of the lookup result is used, so any further matching rows are left
            ' untouched.
            tabela = oDados.LerPrecos(oRecord.GetValue("Artigo"), oRecord.GetValue("Moeda"), oRecord.GetValue("Linha"))

            If tabela.Rows.Count > 0 Then

                tabela.Rows(0).Item("Artigo") = oRecord.GetValue("Artigo").ToString
                tabela.Rows(0).Item("Moeda") = oRecord.GetValue("Moeda").ToString
                tabela.Rows(0).Item("LinPrc") = oRecord.GetValue("Linha")
                tabela.Rows(0).Item("DatInic") = oRecord.GetValue("DataInicio")

                ' Existing rows take PVP and PVPIVA as the grid holds them, while new rows below
                ' pass their string form through TransformaEmDecimal.
                tabela.Rows(0).Item("PVP") = oRecord.GetValue("PVP")
                tabela.Rows(0).Item("PVPIVA") = oRecord.GetValue("PVPIVA")

                ' The flag is set in both branches, so each iteration reports its own case rather
                ' than the previous record's.
                Novo_Registo = False

            Else

                Dim newRow As DataRow
                ' Create new DataRow objects and add to DataTable.
                newRow = tabela.NewRow

                newRow("Artigo") = oRecord.GetValue("Artigo").ToString
                newRow("Moeda") = oRecord.GetValue("Moeda").ToString
                newRow("LinPrc") = oRecord.GetValue("Linha").ToString
                newRow("DatInic") = oRecord.GetValue("DataInicio")

                newRow("PVP") = RotinasBase.TransformaEmDecimal(oRecord.GetValue("PVP").ToString)
                newRow("PVPIVA") = RotinasBase.TransformaEmDecimal(oRecord.GetValue("PVPIVA").ToString)

                Novo_Registo = True

                tabela.Rows.Add(newRow)

            End If

            ' This is called once per record, so each grid line is saved separately.
            oDados.GravaPrecos(tabela, Novo_Registo)

        Next

    End Sub

    Public Sub Grava_Grilo_Artigos()
        Dim oRecord As Record
        Dim tabela As DataTable
        Dim i, a As Short

        ' Lê a linha da grelha
        ' Actualiza / Introduz a linha no SQL
        ' Actualiza / Introduz o preço


        i = Grid.Table.Records.Count - 1

        For a = 0 To i

            oRecord = Grid.Table.Records.Item(a)

            tabela = oDados.LerArtigo(oRecord.GetValue("Artigo"))

            ' When the item is not found, nothing is copied, but the empty table still reaches
            ' UpdateArtigo_Grilo below.
            If tabela.Rows.Count > 0 Then
                ' Null grid cells are skipped, so the stored value stays unchanged. Grid names map
                ' to other column names, for example StkMin to StMin and DiasStkMin to DiasSkRs.
                If Not IsDBNull(oRecord.GetValue("StkMin")) Then
                    tabela.Rows(0).Item("StMin") = oRecord.GetValue("StkMin").ToString()
                End If
                If Not IsDBNull(oRecord.GetValue("DiasStkMin")) Then
                    tabela.Rows(0).Item("DiasSkRs") = oRecord.GetValue("DiasStkMin").ToString()
                End If
                If Not IsDBNull(oRecord.GetValue("PontoEnc")) Then
                    tabela.Rows(0).Item("PontoEnc") = oRecord.GetValue("PontoEnc").ToString()
                End If
                If Not IsDBNull(oRecord.GetValue("DiasPontoEnc")) Then
                    tabela.Rows(0).Item("DiasPEnc") = oRecord.GetValue("DiasPontoEnc").ToString()
                End If
                If Not IsDBNull(oRecord.GetValue("StkMax")) Then
                    tabela.Rows(0).Item("StMax") = oRecord.GetValue("StkMax").ToString()
                End If
                If Not IsDBNull(oRecord.GetValue("DiasStkMax")) Then
                    tabela.Rows(0).Item("DiasSkMx") = oRecord.GetValue("DiasStkMax").ToString()
                End If

                If Not IsDBNull(oRecord.GetValue("QtdMinEnc")) Then
                    tabela.Rows(0).Item("QtdMinEn") = oRecord.GetValue("QtdMinEnc").ToString()
                End If

                If Not IsDBNull(oRecord.GetValue("QtdMinApr")) Then
                    tabela.Rows(0).Item("QtMinCom") = oRecord.GetValue("QtdMinApr").ToString()
                End If

            End If

            ' The item code is passed separately as the key for the update.
            oDados.UpdateArtigo_Grilo(tabela, oRecord.GetValue("Artigo").ToString())

        Next

    End Sub

End Class
