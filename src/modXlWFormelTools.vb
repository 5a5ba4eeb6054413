' Holds the add-in's shared state and two helpers: converting the selected cells between gross and
' net amounts, and sorting name-list entries. The shared state includes the Excel application, the
' ribbon, the name and reference lists with their counts, the VAT rate text and the decimal
' separator. Umrechnen reads CurrMwst, gstrDecChar and gobjExcel, so these must be set before it
' runs. QuickSortNames orders a tNamesList array in place by its strSort field.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Module modXlWFormelTools

    Public Const txtApp As String = "DranoNia"
    Public Const txtSect As String = "XlWFormelTools"
    ''' <summary>
    ''' Built from the assembly's major and minor version, so version 3.2 gives "v3.2".
    ''' </summary>
    Public txtVers As String = "v" & Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString & "." & Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString
    ''' <summary>
    ''' Each _0/_1 constant pair gives German and English text; the non-constant field of the same
    ''' base name is not set in this module.
    ''' </summary>
    Public Const txtTitel_0 As String = "DranoNia Excel Weekly Formel-Tools"
    Public Const txtTitel_1 As String = "DranoNia Excel Weekly Formula Tools"
    Public txtTitel As String
    Public Const txtProgName_0 As String = "Formel-Tools"
    Public Const txtProgName_1 As String = "Formula Tools"
    Public txtProgName As String
    Public Const txtCmdBar_0 As String = "DranoNia Formel-Tools"
    Public Const txtCmdBar_1 As String = "DranoNia Formula Tools"
    Public txtCmdBar As String
    Public Const txtProdCodeSingle As String = "formel-tools"
    Public Const txtProdCodeNet As String = "formel-tools"
    Public Const txtProdCodePro As String = "formel-tools-pro"
    Public Const txtProdCodeUpd As String = "formel-tools-upd"
    Public Const txtMailSlotID As String = "XlWFormelTools"
    Public Const DocVarName As String = "PTSTFWLX"
    Public Const DATFile As String = ""
    Public Const LOGFile As String = "ErrorLOG.txt"
    Public Const LICFile As String = "OBVATO_FORMELTOOLS.lic"
    Public DOCFile As String
    Public Const HasProVers As Boolean = False
    Public Const IsMultiLanguage As Boolean = True
    Public Const AppNameInTitle As Boolean = False

    Public gstrAppName As String = "Excel"
    Public gobjExcel As Excel.Application
    Public MyRibbon As AddinExpress.MSO.IRibbonUI

    '*** Globale Variablen für die Excel-Abfragen
    Public arrNamesList() As tNamesList
    Public cntNamesList As Long

    Public arrRefList() As tNamesList
    Public cntRefList As Long

    Public MustUpdate As Boolean
    Public CurrMwst As String
    Public gstrDecChar As String

    ''' <summary>
    ''' One entry of a name or reference list; strSort is the key that QuickSortNames compares.
    ''' </summary>
    Public Structure tNamesList
        Public strName As String
        Public strRefers As String
        Public strAdr As String
        Public rngRefersTo As Excel.Range
        Public strSheet As String
        Public strObject As String
        Public strSort As String
    End Structure

    Public Sub Umrechnen(strMode As String)
        On Error Resume Next
        ' A True result from CheckLicenses ends the call before any selection check.
        If CheckLicenses Then Exit Sub
        Dim objCell As Object
        Dim rngSelection As Excel.Range
        Dim decMwSt, decBrutto, decNetto As Decimal
        Dim strTmp As String
        With gobjExcel
            If .Workbooks.Count = 0 Then
                Beep
                Exit Sub
            End If
            ' The selection must be non-empty, one contiguous area and free of array formulas.
            If .Selection.Count = 0 Then
                MsgBoxError(String.Format(My.Resources.AddInResources.ErrorBNNBConvertSelection), "", "")
                Exit Sub
            End If
            If .Selection.Areas.Count > 1 Then
                MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularResultsMultiSelect), "", "")
                Exit Sub
            End If
            rngSelection = .Selection
            If rngSelection.HasArray Then
                MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularResultsArray), "", "")
                Exit Sub
            End If
            strTmp = CurrMwst
            ' Drops the percent sign, so "19,5%" becomes "19,5".
            If strTmp.EndsWith("%") Then
                strTmp = Left(strTmp, InStr(strTmp, "%") - 1)
            End If
            ' Only the first separator is swapped to match gstrDecChar; with gstrDecChar "." the
            ' text "19,5" becomes "19.5".
            If InStr(strTmp, ".") <> 0 Or InStr(strTmp, ",") <> 0 Then
                If InStr(strTmp, gstrDecChar) = 0 Then
                    If gstrDecChar = "," Then
                        Mid(strTmp, InStr(strTmp, "."), 1) = gstrDecChar
                    ElseIf gstrDecChar = "." Then
                        Mid(strTmp, InStr(strTmp, ","), 1) = gstrDecChar
                    End If
                End If
            End If
            ' From here a rate that is not a number, or a failing cell, stops and shows
            ' ErrConvert; cells already converted keep their new values.
            On Error GoTo ErrConvert
            ' The rate goes through CSng and becomes a fraction, so "19" gives 0.19.
            decMwSt = CSng(strTmp) / 100

            ' Any other mode value leaves every cell unchanged.
            If strMode = "BruttoNetto" Then
                For Each objCell In .Selection
                    ' Empty cells stay empty.
                    If objCell.Value Is Nothing Then Continue For
                    ' Gross to net divides by 1 + rate: 119 at 0.19 gives 100.
                    decNetto = objCell.Value / (1 + decMwSt)
                    objCell.Value = decNetto
                Next
            ElseIf strMode = "NettoBrutto" Then
                For Each objCell In .Selection
                    If objCell.Value Is Nothing Then Continue For
                    ' Net to gross multiplies by 1 + rate: 100 at 0.19 gives 119.
                    decBrutto = objCell.Value * (1 + decMwSt)
                    objCell.Value = decBrutto
                Next
            End If
        End With
ExitPoint:
        DoEvents()
        Exit Sub
ErrConvert:
        ' The message gets two line breaks and the error text as format arguments.
        MsgBoxError(String.Format(My.Resources.AddInResources.ErrorBNNBConvert, vbCrLf & vbCrLf, Err.Description), "", "")
        Resume ExitPoint
    End Sub

    ''' <summary>
    ''' Sorts the inclusive range Low..High around the middle element's key. The array is a
    ''' reference type, so the caller sees the swaps even though it is passed ByVal. Every call
    ''' returns True.
    ''' </summary>
    Public Function QuickSortNames(ByVal arrNames() As tNamesList, ByVal Low As Integer, ByVal High As Integer) As Boolean
        Dim Temp As tNamesList
        Dim i As Integer
        Dim j As Integer
        Dim Mid As Object

        ' A range of one entry or none, including Low 0 with High -1, is already sorted.
        If High <= Low Then Return True
        Mid = arrNames((Low + High) \ 2).strSort
        i = Low
        j = High
        Do While i <= j
            ' Keys equal to the pivot are also swapped, so i and j keep moving and the loop ends.
            If arrNames(i).strSort >= Mid And arrNames(j).strSort <= Mid Then
                Temp = arrNames(i)
                arrNames(i) = arrNames(j)
                arrNames(j) = Temp
                i = i + 1
                j = j - 1
            Else
                If arrNames(i).strSort < Mid Then i = i + 1
                If arrNames(j).strSort > Mid Then j = j - 1
            End If
        Loop
        ' After the loop, j < i; the two sides are sorted on their own.
        QuickSortNames(arrNames, Low, j)
        QuickSortNames(arrNames, i, High)
        Return True
    End Function
#Region "Properties and Events"


#Region "Lists"


#End Region

#End Region


End Module
