' An example of LorriNo's XMLHelper: builds a sales order (header, a user field, two lines), adds it through
' the DI API (on this machine its stand-in, on the PostgreSQL company schema given as argument, SBODEMOFR by
' default) and reads it back; then installs the eco-tax in that company (clsEcotaxe, from the former DEEE
' rules that examples/XMLHelperExample/ecotaxe.sql puts there) and prices the eco-tax of the order's first line.
Imports LorriNo
Imports LorriNo.XMLHelper

Module Program

    Function Main(ByVal pArgs() As String) As Integer
        SBOTools.SBOcomp = New SAPbobsCOM.Company With {.Server = "127.0.0.1:" & If(Environment.GetEnvironmentVariable("B1_PGPORT"), "54329"),
                                                        .CompanyDB = If(pArgs.Length > 0, pArgs(0), "SBODEMOFR"), .DbUserName = "b1", .DbPassword = "b1"}
        If SBOTools.SBOcomp.Connect() <> 0 Then
            Console.WriteLine("Connexion impossible : " & SBOTools.SBOcomp.GetLastErrorDescription)
            Return 1
        End If

        Dim oOrder As New clsDocument(SAPbobsCOM.BoObjectTypes.oOrders)
        oOrder.SetProp("CardCode", "C20000")
        oOrder.SetProp("DocDueDate", "2027-01-31")
        oOrder.UserFields.SetField("U_Ref", "EX-1")
        oOrder.Lines.SetProp("ItemCode", "A00001")
        oOrder.Lines.SetProp("Quantity", "2")
        oOrder.Lines.Add()
        oOrder.Lines.SetProp("ItemCode", "A00002")
        oOrder.Lines.SetProp("Quantity", "5")
        If oOrder.Add() <> 0 Then
            Console.WriteLine("Echec de l'ajout : " & SBOTools.SBOcomp.GetLastErrorDescription)
            Return 1
        End If

        Dim oRead As New clsDocument(SAPbobsCOM.BoObjectTypes.oOrders)
        oRead.GetByKey(SBOTools.SBOcomp.GetNewObjectKey)
        Console.WriteLine("Commande " & oRead.GetProp("DocEntry") & " : client " & oRead.GetProp("CardCode") & ", réf. " &
                          oRead.UserFields.GetField("U_Ref") & ", échéance " & oRead.GetProp("DocDueDate"))
        For i As Integer = 0 To oRead.Lines.Count - 1
            oRead.Lines.SetCurrentLine(i)
            Console.WriteLine("  ligne " & i + 1 & " : " & oRead.Lines.GetProp("ItemCode") & " x " & oRead.Lines.GetProp("Quantity"))
        Next

        ' Ecotaxe (clsEcotaxe) : installée ou mise à jour dans la société, puis le montant de celle de la ligne 1.
        Call clsEcotaxe.CheckInstall()
        Console.WriteLine("Ecotaxe de la ligne 1 (frais SAP " & clsEcotaxe.GetFretCode("A00001", 1, "FR", "FR", False) & ") : " &
                          clsEcotaxe.GetAmount("A00001", 1, Today, "FR", "FR", clsEcotaxe.CardCodeIsExclude("C20000"), 2).ToString("0.00"))
        Return 0
    End Function

End Module
