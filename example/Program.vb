' The example host: does Excel's and Office's part for the add-in, and no more. As Excel does, it
' creates and connects the real DordaNex.AddinModule first, then opens the workbook file named on
' the command line in the Excel stand-in, and reads commands from standard input until quit.
Imports Microsoft.Office.Interop

Module Program

    ''' <summary>
    ''' Each command word here matches a Case of the Select below, and the word is matched without
    ''' regard to case.
    ''' </summary>
    Private Const Help As String = "Commands:
  select A1:A3,C1:C3   select cells on the active sheet (the first cell becomes the active cell)
  sheet NAME           activate a sheet
  ribbon               show the ribbon: each control and the label it shows
  press ID             press a ribbon control (menu items too, once their menu was opened)
  menu ID              open a dynamic menu and list its items
  edit on | edit off   put Excel into cell-edit mode and out of it
  print                print the workbook (Excel's before-print event)
  show [SHEET]         show a sheet in the workbook file's form
  save FILE            save the workbook to a file
  quit                 disconnect the add-in and end"

    ''' <summary>
    ''' Windows Forms and Office COM calls expect the main thread to be a single-threaded apartment.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        ' Anything other than exactly one argument prints the usage and ends the program with exit
        ' code 2.
        If args.Length <> 1 Then
            Console.WriteLine("Usage: Example.exe WORKBOOK-FILE")
            Environment.Exit(2)
        End If
        Dim app As New Excel.Application
        Dim addin As New DordaNex.AddinModule
        ' Connect must come before Open. Connect hooks the add-in's workbook and window handlers
        ' to app, and Open raises the activation events that those handlers need to see.
        addin.Connect(app)
        Dim wb = app.Workbooks.Open(IO.Path.GetFullPath(args(0)))
        Console.WriteLine("Opened " & wb.Name & " and connected the add-in. Type help for the commands.")
        Do
            Console.Write("> ")
            Dim line = Console.ReadLine()
            ' ReadLine gives Nothing when input ends, for example when piped commands run out.
            ' Leaving the loop then still disconnects the add-in.
            If line Is Nothing Then Exit Do
            ' The line splits into at most two parts, so the argument keeps its spaces: "sheet
            ' Sales 2" gives "sheet" and "Sales 2".
            Dim parts = line.Trim().Split({" "c}, 2)
            Dim arg = If(parts.Length > 1, parts(1).Trim(), "")
            ' A failing command, such as a bad address or an unknown sheet name, is reported and
            ' the loop goes on.
            Try
                Select Case parts(0).ToLowerInvariant()
                    Case ""
                    Case "help"
                        Console.WriteLine(Help)
                    Case "select"
                        app.ActiveSheet.Range(arg).Select()
                        Console.WriteLine("Selected " & app.Selection.Address(False, False) & " on " & app.ActiveSheet.Name & ", active cell " & app.ActiveCell.Address(False, False))
                    Case "sheet"
                        app.Sheets(arg).Activate()
                        Console.WriteLine("Active sheet: " & app.ActiveSheet.Name)
                    Case "ribbon"
                        For Each el In addin.RibbonXml.Root.Descendants().Where(Function(x) x.Attribute("id") IsNot Nothing OrElse x.Attribute("idQ") IsNot Nothing)
                            Dim id = CStr(If(el.Attribute("id"), el.Attribute("idQ")))
                            ' A tab sits under customUI, ribbon and tabs, so it has three
                            ' ancestors and no indent; each level below it adds two spaces.
                            Console.WriteLine(New String(" "c, 2 * (el.Ancestors().Count() - 3)) & el.Name.LocalName & " " & id & " """ & addin.LabelOf(id) & """")
                        Next
                    Case "press"
                        ' ClickControl and OpenMenu use the found control without checking it, so
                        ' an unknown id is caught here first. Items of a dynamic menu are found
                        ' only after the menu command has opened that menu.
                        If addin.FindControl(arg) Is Nothing Then
                            Console.WriteLine("No control " & arg & " on the ribbon.")
                        Else
                            addin.ClickControl(arg)
                            Console.WriteLine("Pressed " & arg & ".")
                        End If
                    Case "menu"
                        If addin.FindControl(arg) Is Nothing Then
                            Console.WriteLine("No control " & arg & " on the ribbon.")
                        Else
                            For Each item In addin.OpenMenu(arg)
                                Console.WriteLine("  " & item.Id & " """ & item.Caption & """")
                            Next
                        End If
                    Case "edit"
                        ' Any argument other than off, an empty one included, turns edit mode on.
                        ' While it is on, CommandBars.GetEnabledMso reports Excel's commands as
                        ' disabled.
                        app.CellEditMode = (arg <> "off")
                        Console.WriteLine(If(app.CellEditMode, "Editing a cell.", "Not editing."))
                    Case "print"
                        ' This raises Excel's before-print event for the add-in; nothing is
                        ' printed.
                        app.ActiveWorkbook.PrintOut()
                        Console.WriteLine("Printed.")
                    Case "show"
                        Console.Write(app.ActiveWorkbook.FileText(If(arg = "", app.ActiveSheet, app.Sheets(arg))))
                    Case "save"
                        app.ActiveWorkbook.SaveAs(IO.Path.GetFullPath(arg))
                        Console.WriteLine("Saved to " & arg & ".")
                    Case "quit"
                        Exit Do
                    Case Else
                        Console.WriteLine("Unknown command: " & parts(0) & ". Type help for the commands.")
                End Select
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            End Try
        Loop
        ' The add-in is disconnected both on quit and at end of input, before the process exits
        ' with code 0.
        addin.Disconnect()
        Console.WriteLine("Disconnected the add-in.")
        Environment.Exit(0)
    End Sub

End Module
