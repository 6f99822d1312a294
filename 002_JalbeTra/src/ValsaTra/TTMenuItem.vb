Namespace ValsaTra
    ''' <summary>
    ''' A menu entry built from a "key|type|text|exe" string. An entry given gathered sub-strings
    ''' nests them by key prefix; a leaf starts its program or raises a message.
    ''' </summary>
    Class TTMenuItem
        Inherits ToolStripMenuItem

        ' eventi
        Public Shared Event CloseMenu()
        Public Event ItemClicked(ByVal MessageID As String)
        Public Event GotFocusOnButton()


        Dim MyTranslatorVar As ObroLor.RenvoNia
        ''' <summary>
        ''' The image is loaded for every item from a path relative to the current directory, which
        ''' launching a program changes until the program exits. Image.FromFile throws if the file
        ''' is missing, so the constructor fails.
        ''' </summary>
        Dim ImageCheck As Image = Image.FromFile(IO.Path.Combine("IMG", "ok.ico"))

        ' The strings contained in the array is formatted "Item|Type|ID|ExepathIfAny"
        ' NOTE If you add here add also in the code below
        Private SubItemVar() As String

        Private Enum InfosOrder As Integer
            IDEntryName = 0
            ITEM_TYPE = 1
            TEXT = 2
            EXEPATH = 3
        End Enum

        ' IDEntryName is the filename.
        Public IDEntryName As String

        Private ExePathVar As String
        Private hasSubItemsVar As Boolean
        Private TextVar As String
        Private IDVar As String
        Private TypeVar As enType

        ' in sé questo primo enType riflette quello di TTButtonMenu.enType ma possono essere liberamente
        ' separati magari un domani ...
        Public Enum enType
            SPX
            USER
            SPX_USE
        End Enum

        Private Property hasSubItems() As Boolean
            Get
                Return hasSubItemsVar
            End Get
            Set(ByVal Value As Boolean)
                hasSubItemsVar = Value
            End Set
        End Property

        Public Property ExePath() As String
            Get
                Return ExePathVar
            End Get
            Set(ByVal Value As String)
                ExePathVar = Value
            End Set
        End Property

        Public Overrides Property Text() As String
            Get
                Return TextVar
            End Get
            Set(ByVal Value As String)
                TextVar = Value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return IDVar
            End Get
            Set(ByVal Value As String)
                IDVar = Value
            End Set
        End Property

        Public Property Type() As enType
            Get
                Return TypeVar
            End Get
            Set(ByVal Value As enType)
                TypeVar = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal MyInfo As String, ByVal ParentLevelSubitems() As String, ByVal InfoDefaultEntry As String, ByVal MyTranslator As ObroLor.RenvoNia)
            MyBase.New()

            MyTranslatorVar = MyTranslator
            ' i sottoelementi sono concernenti solo il parentlevel e non impareniati al tlevel
            ' dentrando direttamente dal costruttore, e ciò mi permette di creare semplicemente
            ' ricorrendo restituendo solo un lever ad ogni ritorno.
            Dim InfoDefaultEntryArray() As String = InfoDefaultEntry.Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))

            GetAllInfos(MyInfo)

            '' roba standard di stile. 
            '=========================================
            'Sembra un po' strano però mi occorre farglielo fare così dato che le stringhe cariccano solo 
            'durante la fase di Run. Per cui non posso fare tutta la classe con le proprietà nelle 
            'loro varianti Frame window ezzecetera.
            'I colori e font ho messo come nell'altro TTButtonMenu, altrimenti cè casino che dato come li riaggiorna 
            'credo automatizzati alla fonte col parent
            Me.DropDown.Font = New Font("Arial", 11.25!, FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.DropDown.BackColor = Color.Silver
            Me.DropDown.ForeColor = SyriZa.TTButtonForeColor
            '=========================================

            ' carica gli elementi della info dell'item e degli eventuali sottoelementi inizia sempre un ItemType
            ' |PARTIPriorità/Istruzioni Ricorrenti|1001|Partipr.exe
            ' quello che esegue la relativa applicazione informata dall'item
            ' eventuali sottoelementi devono essere sistemati  nella collection dentro MyInfo
            ' i subitems sono coerenti a quelli contenuti nel Configurationfile

            ' in realtà qua non dovrei occuparmi di quello, rilancio quelli del Parentlevel
            SubItemVar = ParentLevelSubitems

            ' verify the existance of sub items and add them if any
            For i As Integer = 0 To ParentLevelSubitems.Length - 1
                ' The array is shared by reference with the caller and with SubItemVar, so strings
                ' blanked below are skipped both here and in TTMenuItem_DropDownItemClicked. For
                ' example, with {Item1_A, Item1_A_X, Item1_B}, Item1_A_X is moved into a nested
                ' item under Item1_A and blanked, then Item1_B is added plain. Descendants must
                ' come after their parent in the array.
                If ParentLevelSubitems(i) <> String.Empty Then
                    ' THis item.

                    Dim CurrentItemSplitted() As String = ParentLevelSubitems(i).Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))

                    If CurrentItemSplitted(CInt(InfosOrder.IDEntryName)) = InfoDefaultEntryArray(CInt(InfosOrder.IDEntryName)) Then
                        ' The default entry gets a plain ToolStripMenuItem with the check image.
                        ' Clicks on it and on the plain text items are handled by
                        ' TTMenuItem_DropDownItemClicked.
                        Me.DropDownItems.Add(MyTranslateMessage(CurrentItemSplitted(CInt(InfosOrder.TEXT))), ImageCheck)
                    Else
                        Dim MyChildSubItems() As String = New String() {}
                        For j As Integer = i + 1 To ParentLevelSubitems.Length - 1
                            Dim CurrentSubItemSplitted() As String = ParentLevelSubitems(j).Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))
                            If CurrentSubItemSplitted(CInt(InfosOrder.IDEntryName)).StartsWith(CurrentItemSplitted(CInt(InfosOrder.IDEntryName)) & "_") Then
                                ReDim Preserve MyChildSubItems(MyChildSubItems.Length)
                                MyChildSubItems(MyChildSubItems.Length - 1) = ParentLevelSubitems(j)
                                ParentLevelSubitems(j) = String.Empty
                            End If
                        Next
                        If MyChildSubItems.Count > 0 Then
                            ' Nested items get an empty default, so no check mark is shown below
                            ' this level.
                            Dim NewItem As New TTMenuItem(ParentLevelSubitems(i), MyChildSubItems, String.Empty, MyTranslator)
                            Me.DropDownItems.Add(NewItem)
                        Else
                            Me.DropDownItems.Add(MyTranslateMessage(CurrentItemSplitted(CInt(InfosOrder.TEXT))))
                        End If
                    End If
                End If
            Next
        End Sub

        Private Function MyTranslateMessage(ByVal Message As String) As String
            ' to properly translate from ID to messages
            If IsNumeric(Message) AndAlso Message.Length = 4 Then
                Return MyTranslatorVar.TranslateMessage(Message)
            Else
                Return Message
            End If
        End Function

        Public Sub New(ByVal MyInfo As String, ByVal InfoDefaultEntry As String, ByVal MyTranslator As ObroLor.RenvoNia)
            ' chiamata per i sottoelementi
            MyBase.New()

            MyTranslatorVar = MyTranslator
            Dim InfoDefaultEntryArray() As String = InfoDefaultEntry.Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))

            ' carica gli elementi della info dell'item e degli eventuali sottoelementi inizia sempre un ItemType
            ' |PARTIPriorità/Istruzioni Ricorrenti|1001|Partipr.exe
            ' quello che esegue la relativa applicazione informata dall'item
            ' eventuali sottoelementi devono essere sistemati  nella collection dentro MyInfo
            ' i subitems sono coerenti a quelli contenuti nel Configurationfile

            GetAllInfos(MyInfo)

            ' se il suo ID è quello di default inserisce il check altrimenti nulla !
            If InfoDefaultEntryArray(CInt(InfosOrder.IDEntryName)) = IDEntryName Then
                ' A leaf shows the check only when its key equals the key of the button's default
                ' entry.
                Me.Image = ImageCheck
            End If
        End Sub

        ''' <summary>
        ''' The comparison is case-sensitive; anything but USER or SPX_USE, including an empty
        ''' field, is SPX.
        ''' </summary>
        Private Function GetItemType(ByVal s As String) As enType
            ' prende la prima stringa delle info secondo cui banalmente dice se è USER o SPX
            If s = TTButtonMenu.USER Then
                Return enType.USER
            ElseIf s = TTButtonMenu.SPX_USE Then
                Return enType.SPX_USE
            Else
                Return enType.SPX
            End If
        End Function

        Private Sub GetAllInfos(ByVal StrIDExe As String)
            Dim IDFILESArray() As String = StrIDExe.Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))

            ' At least three fields are needed, and the program at field 3 is optional. SPX_USE
            ' items return before it and leave ExePath as Nothing, which ExecuteApplication treats
            ' as nothing to start.
            IDEntryName = IDFILESArray(CInt(InfosOrder.IDEntryName))
            Type = GetItemType(IDFILESArray(CInt(InfosOrder.ITEM_TYPE)))
            ID = IDFILESArray(CInt(InfosOrder.TEXT))
            ' Param to visualize on main menu
            Text = MyTranslateMessage(ID)
            ' if this item has an associated application
            If Type = enType.SPX_USE Then
                ' in this case the exe path is empty
                Exit Sub
            End If
            If IDFILESArray.Length > 3 Then
                ExePath = IDFILESArray(CInt(InfosOrder.EXEPATH))
            Else
                ExePath = String.Empty
            End If
        End Sub

        Private Sub TTToolStripMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
            ' Items with a drop-down only open it. A leaf either raises ItemClicked with its
            ' untranslated text field as the message ID or starts its program.
            If Me.DropDownItems.Count > 0 Then
                Exit Sub
            End If
            If Type = enType.SPX_USE Then
                RaiseEvent ItemClicked(ID)
            Else
                ExecuteApplication()
            End If
        End Sub


        Private Sub TTMenuItem_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MyBase.DropDownItemClicked
            ' chiamata qualora il sottoelemento abbia altri sottoelementi
            Dim CurrentItemSplitted() As String
            For i As Integer = 0 To SubItemVar.Length - 1
                If Not SubItemVar(i).Equals(String.Empty) Then
                    ' Entries are matched by translated text, so two entries with the same
                    ' displayed text resolve to the first one. A leaf reached here must have the
                    ' program field, or indexing throws.
                    CurrentItemSplitted = SubItemVar(i).Split(Convert.ToChar(TTButtonMenu.FIELD_SEPARATOR))
                    ' se il testo del menu coincide con quello nell'item
                    If MyTranslateMessage(CurrentItemSplitted(CInt(InfosOrder.TEXT))) = e.ClickedItem.Text Then
                        ' Ok è questo. Ora devo vedere se esso 
                        ' Ha a sua volta elementi dentro
                        If CType(e.ClickedItem, ToolStripMenuItem).HasDropDownItems() = True Then
                            ' Lo ritrovato e va ok.
                            Exit Sub
                        Else
                            ' E non sono entri in questo infinito loop perchè ogni item ha il suo unico ID  e va
                            ' letto in base a quest'ultimo.
                            ' Ma se in un sottoitem ha anche un assotiato exe allora deve essere eseguito.
                            If CurrentItemSplitted.Length > CInt(InfosOrder.EXEPATH) Then
                                ExePath = CurrentItemSplitted(CInt(InfosOrder.EXEPATH))
                            Else
                                ExePath = String.Empty
                            End If
                            IDEntryName = CurrentItemSplitted(CInt(InfosOrder.IDEntryName))
                            ' The path and key must be copied above before this call. For an item
                            ' directly in the button's menu, PerformClick raises that menu's
                            ' ItemClicked, which reads them back to save the choice as default. It
                            ' also raises this item's Click, which exits because the item has
                            ' drop-down items, so the program starts only once below.
                            e.ClickedItem.OwnerItem.PerformClick()
                            If GetItemType(CurrentItemSplitted(CInt(InfosOrder.ITEM_TYPE))) = enType.SPX_USE Then
                                RaiseEvent ItemClicked(CurrentItemSplitted(CInt(InfosOrder.TEXT)))
                            Else
                                ExecuteApplication()
                            End If
                        End If
                        Exit For
                    End If
                End If
            Next
        End Sub

        Private Sub ExecuteApplication()
            If ExePathVar Is Nothing Then
                Exit Sub
            ElseIf ExePathVar.Length = 0 Then
                Exit Sub
            End If

            ' Verifica se la exe applicazione è associata a parametri
            Dim ExeWithParams() As String = Split(ExePathVar, " ")
            Dim Parameters As String
            Dim IsAParam As Boolean = False
            Dim ExeFile As String = ExePathVar

            Parameters = String.Empty
            ' Parameters are split off only when the first space-separated token contains
            ' lowercase ".exe" and a second token follows. "C:\App\run.exe -a 1" starts run.exe
            ' with "-a 1". "C:\Program Files\x.exe" keeps the whole string as the path, because
            ' its first token has no ".exe".
            If ExeWithParams.Count > 1 AndAlso ExeWithParams(0).IndexOf(".exe") <> -1 Then
                Try
                    If ExeWithParams(1) <> String.Empty Then
                        IsAParam = True
                    End If
                Catch Ex As Exception
                    ' non è una applicazione con parametri o comunque gliela faccio eseguire di default.
                    ' voglio dire, se ho messo una riga di comando leggibile, allora...
                End Try
            End If
            ' This closes the menus before the launch below blocks the UI thread in WaitForExit.
            ' CloseMenu is shared, so every handler of it runs.
            RaiseEvent CloseMenu()

            ' estrae i parametri
            If IsAParam Then
                ' The parameters start one character after the program token, skipping the
                ' separating space.
                Parameters = ExePathVar.Substring(ExePathVar.IndexOf(ExeWithParams(0)) + ExeWithParams(0).Length() + 1)
                ExeFile = ExeWithParams(0)
            Else
                Parameters = String.Empty
            End If
            'BtnMenuItem is able to execute only one program when the selected item has no subitem.
            Dim PrevDir As String = IO.Directory.GetCurrentDirectory()
            Try
                Dim TheProcess As Process
                ' Dice in cui lanciare il programma.
                Dim ExeDir As String = IO.Path.GetDirectoryName(ExeFile)
                If Not String.IsNullOrEmpty(ExeDir) Then
                    IO.Directory.SetCurrentDirectory(ExeDir)
                End If
                ' Qua facciamosi basta.
                TheProcess = Process.Start(ExeFile, Parameters)
                Using TheProcess
                    TheProcess.WaitForExit()
                End Using
            Catch
                MsgBox("Applicazione non esistente: " & ExePath)
            Finally
                IO.Directory.SetCurrentDirectory(PrevDir)
            End Try
        End Sub

        Private Sub TTMenuItem_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
            ' Every repaint of the item hands focus back to the button.
            RaiseEvent GotFocusOnButton()
        End Sub

    End Class

End Namespace
