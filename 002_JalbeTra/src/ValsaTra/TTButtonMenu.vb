Option Explicit On
Option Strict On

Imports JalbeTra.ObroLor

Namespace ValsaTra
    ''' <summary>
    ''' A menu button laid out in a shared grid by creation order. It reads the INFO, ImgPath and
    ''' Item keys of its section. On click it starts its default program when one is set, otherwise
    ''' it opens the menu of entries.
    ''' </summary>
    Public Class TTButtonMenu
        Inherits TTButtonH

        Public Shared Event UserItemClicked(ByVal MessageID As String)

        ' traduttore dell'app
        Dim MyTranslatorVar As RenvoNia

        Dim WithEvents BtnMenuItem As TTMenuItem

        Public Shared FIELD_SEPARATOR As String = "|"

        ' questa variabile statica mi tiene memorizzato quanti bottoni del tipo TTButtonMenu sono attualmente
        ' attivi o comunque "visibili" sulla pagina. Alla creazione ne aumento l'occorrenza e lo decremnto
        ' alla distruzione dell'oggetto. Dimenticarmi di decrementarlo non è così male dato che ho previsto
        ' nella distruzione di un tasto una condizione per cui se la variabile statica è < 0 allora viene 
        ' messa a 0. 
        Private Shared HowManyBtn As Integer = 0

        ' le variabili sottostanti sono condivise da tutti i bottoni di questo tipo
        ' servono a indicare quale sarà la posizione alla creazione del bottone stesso
        ' per collimare con l'immagine di sfondo, e poi legge da dove a dove arriva spostandosi
        ' una sopra l'altra e una affianco all'altra. Essendo Shared possono anche di libreria
        ' non ho voluto renderle implicitamente Private in modo che qualcuno se ne possa servire
        ' magari quando tra un po' di anni faccio un importante refactory del codice nel quale comunque
        ' dovrò avere soprattutto molto tempo. Prego i futuri programmatori se volessero farlo di
        ' tenere pure conto che ci sarebbe anche una macchina a stati finiti da gestire, ovvero
        ' bisognerebbe prevedere i casi in cui si abbia un numero di bottoni di questo tipo > 4.
        ' Idealmente occorre mettere da qualche parte dei controlli "STATIC" che monitorizzino quanti
        ' bottoni TTButtonMenu sono stati messi nella pagina.
        Public Shared Property FirstButtonLocation As Point
            Get
                FirstButtonLocation = New Point(FirstButtonLocation_X, FirstButtonLocation_Y)
            End Get
            Set(ByVal value As Point)
                FirstButtonLocation_X = value.X
                FirstButtonLocation_Y = value.Y
            End Set
        End Property
        Private Shared FirstButtonLocation_X As Integer = 165
        Private Shared FirstButtonLocation_Y As Integer = 130
        Private Const DISTANZA_TRA_BOTTONI As Integer = 5
        Private Const NOfButtonsRow As Integer = 4 ' how many buttons for row

        ' Tags
        Private Const INFO As String = "Info"
        Private Const ITEM As String = "Item"
        Private Const IMGPATH As String = "ImgPath"

        ' definizioni di sezioni possibili
        Friend Shared USER As String = "USER"
        Friend Shared SPX As String = "SPX"
        Friend Shared SPX_USE As String = "SPX_USE"

        ' Each item in INFO is separated by | according to the InfosOrder
        Private Enum InfosOrder As Integer
            BTNTYPE = 0
            TEXT_OR_ID = 1
            DEFAULT_ENTRY = 2
            ' NOTE If you add here add also in the code below
        End Enum

        ' questa variabile mi serve a tenere conto di un riferimento al nome della sezione
        Public SectionName As String = String.Empty

        '' items members
        Private WithEvents BtnMenu As New ContextMenuStrip()

        Private Const DefaultHigth As Integer = 180
        Private Const DefaultWigth As Integer = 200

        Private ID As String ' it is a string used to retrive is name from SPX system sections
        Private TypeVar As enType
        Private ExePathVar As String

        Private TextVar As String
        Private DefaultEntryVar As String

        ' Configuration files and its sections
        Private ConfigurationFileVar As CyreZo.TTConfigurationFile
        Private InfoDefaultEntry As String = String.Empty

        Private Enum enType
            SPX
            USER
        End Enum

        Private Property TypeOfBtn() As enType
            Get
                Return TypeVar
            End Get
            Set(ByVal value As enType)
                TypeVar = value
            End Set
        End Property

        Public Property ExePath() As String
            Get
                Return ExePathVar
            End Get
            Set(ByVal value As String)
                ExePathVar = value
            End Set
        End Property

        ''' <summary>
        ''' The value is stored only in TextVar; the base control's Text is not assigned here.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return TextVar
            End Get
            Set(ByVal Value As String)
                TextVar = Value
            End Set
        End Property
        Public Property DefaultEntry() As String
            Get
                Return DefaultEntryVar
            End Get
            Set(ByVal Value As String)
                DefaultEntryVar = Value
            End Set
        End Property
        Private Property ConfigurationFile() As CyreZo.TTConfigurationFile
            Get
                Return ConfigurationFileVar
            End Get
            Set(ByVal Value As CyreZo.TTConfigurationFile)
                ConfigurationFileVar = Value
            End Set
        End Property

        ' to assure that size of this button is always of default dimensions
        Public Overloads Property Size() As Size
            Get
                Return MyBase.Size
            End Get
            Set(ByVal Value As Size)
                ' Overloads hides the base Size only for calls made through a TTButtonMenu
                ' reference. Any height and width set here become 180 and 200, which the grid
                ' spacing relies on.
                If Value.Height <> DefaultHigth Then
                    Value.Height = DefaultHigth
                End If
                If Value.Width <> DefaultWigth Then
                    Value.Width = DefaultWigth
                End If
                MyBase.Size = Value
            End Set
        End Property

        Sub New(ByVal SecName As String, ByVal CfgFile As CyreZo.TTConfigurationFile, ByVal MyTranslator As RenvoNia)
            MyTranslatorVar = MyTranslator

            ' This is incremented before the grid position below is computed, so the first button
            ' counts as 1.
            HowManyBtn += 1

            ConfigurationFileVar = CfgFile
            SectionName = SecName
            ' la sezione del bottone {Inizio: "TAG"|{SPX|USER}|"ID"|"FileDiDefault"}
            Dim IniInfo As String = CfgFile(SecName, INFO)

            ' FIELD_SEPARATOR must stay exactly one character, since Convert.ToChar throws on any
            ' other length. It is shared with TTMenuItem and with what is already stored in the
            ' files.
            Dim InfoSplitted() As String = IniInfo.Split(Convert.ToChar(FIELD_SEPARATOR))

            ' Legge il default entry della sezione
            Dim DefaultEntryName As String = String.Empty
            ' The default key named in field 2 of INFO is looked up in the same section, and field
            ' 2 of its value is taken as the program path. For example, INFO "USER|1001|Item2"
            ' with Item2 "USER|Text|App.exe" gives "App.exe", so a click on the button starts
            ' App.exe instead of opening the menu.
            If InfoSplitted.Length > 2 AndAlso InfoSplitted(2).Length > 0 Then
                Dim IniDef As String = CfgFile(SecName, InfoSplitted(2))

                Dim IniSplitted() As String = IniDef.Split(Convert.ToChar(FIELD_SEPARATOR))
                If IniSplitted.Length > 2 Then
                    DefaultEntryName = IniSplitted(2)
                End If
            End If

            ' Get image dimensions
            Me.ButtonImage = CfgFile(SecName, IMGPATH)
            ' parse the setting part of the IniInfo
            GetAllInfos(CfgFile(SecName, INFO), DefaultEntryName)

            Dim ImgRectangle As Rectangle

            ' The 88x80 image at (55,37) sits about the middle of the 200 px width.
            ImgRectangle.Size = New Size(88, 80)
            ImgRectangle.Location = New Point(55, 37)
            Me.ButtonImageRectangle = ImgRectangle

            ' place the entries under the image
            ImgRectangle.Location = New Point(30, 120)
            ' Rectangle is a structure, so the copy already given to ButtonImageRectangle is not
            ' changed by reusing it. This 130x60 text box at (30,120) reaches the 180 px bottom
            ' edge.
            ImgRectangle.Size = New Size(130, 60)
            Me.ButtonTextRectangle = ImgRectangle

            '' Determines the top left corner of the button according with how many
            '' buttons in the row is suppose to be.
            Dim xOffSet As Integer ' it is the button origin corner (upper left)
            Dim yOffSet As Integer
            Dim HowManyRow As Integer
            Dim LastBtnInRow As Integer

            ' The grid slot comes from the count after this button was added, four per row, 205 px
            ' apart across and 185 px down. Button 1 gets (165,130), button 4 gets (780,130) and
            ' button 5 gets (165,315). A remainder of 0 means the last column of the current row.
            HowManyRow = HowManyBtn \ NOfButtonsRow
            LastBtnInRow = HowManyBtn Mod NOfButtonsRow
            If LastBtnInRow = 0 Then
                LastBtnInRow = NOfButtonsRow
            Else
                HowManyRow += 1
            End If

            xOffSet = FirstButtonLocation_X + ((DefaultWigth + DISTANZA_TRA_BOTTONI) * (LastBtnInRow - 1))
            yOffSet = FirstButtonLocation_Y + ((DefaultHigth + DISTANZA_TRA_BOTTONI) * (HowManyRow - 1))
            Me.Location = New Point(xOffSet, yOffSet)

            ' This needs ID, so GetAllInfos must already have run.
            Me.Name = "TtButton" & ID
            Me.TabIndex = HowManyBtn + 1

            Me.FunctionalKeyText = String.Empty

            Me.UseFixDimensions = False

            Me.TextAlign = ContentAlignment.MiddleCenter

            Me.Size = New Size(DefaultWigth, DefaultHigth)
            Me.Font = New Font("Arial", 16, FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

            BtnMenu.BackColor = Color.Silver
            BtnMenu.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            BtnMenu.ForeColor = SyriZa.TTButtonForeColor
            BtnMenu.Name = "CMS"
            BtnMenu.Size = New System.Drawing.Size(61, 4)
            ' Assigning the strip also opens it on right-click; left-click opens it from the Click
            ' handler.
            ContextMenuStrip = BtnMenu

            ' aggiungere gli elementi alla menu in base pigrepigre di queste righe che vanno lette dalla
            ' "SectioName" codificate nel seguente modo "ITEM-xxxxx|{.exe}"   
            ' Nota che contengono anche una estensione qualora fosse prevista.
            AddItem(SecName)

        End Sub

        Private Sub TTButtonMainMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
            ' Uno potrebbe pure metterle con le hotkey della tastiera, ma non vorrei alla fine che qualche
            ' bottone inadeguato magari col Delphi gli storpia il codice 

            ' Dovrà richiamare un EXE, forse avrò bisogno anche della directory in cui lanciarlo, 
            ' Il sistema, il chiamante e chiamato, dovrà accettare anche dei parametri nella riga di 
            ' comando. E potremmo anche passargli l'informazione del TMS in cui correre che andrà
            ' letto col [System]ConfigFile quando invece un App parte SENZA o CON parametri.
            ' Seguono i codici RC: RC=0 normale uscita, RC=1 esci dal sensor, RC=?? altri errori,

            Dim MousePos As Point
            ' With no default program, the menu opens at the mouse if the pointer is over the
            ' button. Otherwise, e.g. for a click from the keyboard, it opens at the button's
            ' centre in screen coordinates.
            If ExePath Is Nothing OrElse ExePath.Length = 0 Then
                MousePos = Me.Parent.PointToClient(MousePosition)
                If MousePos.X > Me.Location.X + Me.Size.Width OrElse _
                   MousePos.X < Me.Location.X OrElse _
                   MousePos.Y > Me.Location.Y + Me.Height OrElse _
                   MousePos.Y < Me.Location.Y Then
                    MousePos = Me.Parent.PointToScreen(Me.Location)
                    MousePos = New Point(MousePos.X + CInt(Me.Width / 2), MousePos.Y + CInt(Me.Height / 2))
                Else
                    MousePos = MousePosition
                End If

                BtnMenu.Show(MousePos)
            Else
                Try
                    ' C'è da lanciare una applicazione, tipica di qualche supervisore, come fa il 
                    ' menu partenze luce. Se ci penso bene anche il menu principale è un exe.
                    ' Qua ci vuole il trucco per settare la directory in cui poter eseguire.
                    Dim MyProcess As Process
                    ' SetCurrentDirectory changes the directory for the whole process, which also
                    ' affects relative paths opened later, such as the check image in TTMenuItem.
                    ' WaitForExit blocks the UI thread until the program ends, and any failure
                    ' ends in the message box.
                    Dim ExeDir As String = IO.Path.GetDirectoryName(ExePath)
                    If Not String.IsNullOrEmpty(ExeDir) Then
                        IO.Directory.SetCurrentDirectory(ExeDir)
                    End If
                    MyProcess = Process.Start(ExePath, "")
                    MyProcess.WaitForExit()

                Catch
                    MsgBox("Applicazione non esistente: " & ExePath)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Only the exact string USER gives USER; anything else, including an empty field, is SPX.
        ''' </summary>
        Private Function GetBtnType(ByVal s As String) As enType
            ' prende la prima stringa delle info secondo cui banalmente dice se è USER o SPX
            If s = USER Then
                Return enType.USER
            End If
            Return enType.SPX
        End Function

        Private Sub GetAllInfos(ByVal StrIDExe As String, ByVal ExePathItemDefault As String)
            Dim IDFILESArray() As String = StrIDExe.Split(Convert.ToChar(FIELD_SEPARATOR))

            ' INFO needs at least two fields or indexing throws; field 2 is optional.
            TypeOfBtn = GetBtnType(IDFILESArray(TTButtonMenu.InfosOrder.BTNTYPE))
            ID = IDFILESArray(CInt(TTButtonMenu.InfosOrder.TEXT_OR_ID))

            ' Param to visualize on main menu
            Text = MyTranslateMessage(ID)

            If IDFILESArray.Length >= 3 Then
                DefaultEntry = IDFILESArray(CInt(TTButtonMenu.InfosOrder.DEFAULT_ENTRY))
            Else
                DefaultEntry = String.Empty
            End If

            ' When no default path was found, ExePathVar is left as Nothing, and the click then
            ' opens the menu.
            If ExePathItemDefault.Length > 0 Then
                ExePathVar = ExePathItemDefault
            End If
        End Sub

        ''' <summary>
        ''' Only four-character numeric IDs go through the translator; any other text is shown as
        ''' written.
        ''' </summary>
        Private Function MyTranslateMessage(ByVal Message As String) As String
            ' to properly translate from ID to messages
            If IsNumeric(Message) AndAlso Message.Length = 4 Then
                Return MyTranslatorVar.TranslateMessage(Message)
            Else
                Return Message
            End If
        End Function


        ' Qui si presume di aver già trovato la sezione
        Private Sub AddItem(ByVal SecName As String)
            Dim s As String
            Dim ItemColl As Collections.Specialized.StringCollection = ConfigurationFileVar(SecName)

            For Each s In ItemColl
                ' en Tags per streamline the program.
                If s.StartsWith(TTButtonMenu.ITEM) Then
                    ' Build the line insert as sub menu of the sub item
                    If Not s.Contains("_") Then
                        'Builds the string array of the SubItems if they exists
                        Dim ParentLevelSubitems() As String = New String() {}
                        Dim ParentLevelItemIndex As Integer = -1
                        Dim CurrentSubItemsIndex As Integer = 0
                        Dim HasSubItems As Boolean = False
                        Dim CurrentSubItems As System.Collections.Specialized.StringCollection
                        ' Check for each item
                        CurrentSubItems = ConfigurationFileVar.GetEntries(SecName)
                        Dim j As Integer = 0
                        For Each SubItemStr As String In CurrentSubItems
                            If SubItemStr.ToUpper.StartsWith(s.ToUpper & "_") Then
                                ReDim Preserve ParentLevelSubitems(ParentLevelSubitems.Length)
                                ' Each gathered string is "key|value", e.g.
                                ' "Item1_A|USER|1002|b.exe", which is the field order TTMenuItem
                                ' expects.
                                ParentLevelSubitems(j) = SubItemStr & TTButtonMenu.FIELD_SEPARATOR & ConfigurationFileVar(SecName, SubItemStr)
                                j += 1
                                HasSubItems = True
                            End If
                        Next

                        If HasSubItems Then
                            ' Creates an item with sub items
                            BtnMenuItem = New TTMenuItem(s & TTButtonMenu.FIELD_SEPARATOR & ConfigurationFileVar(SecName, s), _
                                                           ParentLevelSubitems, InfoDefaultEntry, MyTranslatorVar)

                            BtnMenu.Items.Add(BtnMenuItem)
                        Else
                            BtnMenuItem = New TTMenuItem(s & TTButtonMenu.FIELD_SEPARATOR & ConfigurationFileVar(SecName, s), InfoDefaultEntry, MyTranslatorVar)
                            BtnMenu.Items.Add(BtnMenuItem)
                        End If
                        ' Every item is heard, not only the last one assigned to BtnMenuItem (CloseMenu is
                        ' shared, so its Handles clause hears them all).
                        AddHandler BtnMenuItem.GotFocusOnButton, AddressOf BtnMenuItem_GotFocusOnButton
                        AddHandler BtnMenuItem.ItemClicked, AddressOf BtnMenuItem_ItemClicked
                    End If
                ElseIf s.StartsWith(TTButtonMenu.INFO) Then
                    ' Check the name of the default entry here
                    If DefaultEntry <> String.Empty Then
                        ' InfoDefaultEntry is set only when the walk reaches the INFO key, so only
                        ' Item keys listed after INFO in the section get the check mark for the
                        ' default.
                        InfoDefaultEntry = DefaultEntry & TTButtonMenu.FIELD_SEPARATOR & ConfigurationFileVar(SecName, DefaultEntry)
                    Else
                        InfoDefaultEntry = String.Empty
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' This fires only for entries directly in the button's menu. SPX_USE entries pass a
        ''' message on and never become the default. Any other choice becomes the program the button
        ''' starts on its next click, and it is written back.
        ''' </summary>
        Private Sub BtnMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles BtnMenu.ItemClicked
            ' questo retrieve significa che se ci clicco su con un item di tipo SPX_USE, 
            ' allora lo deve reindirizzare alla funzione "Click" .... qualarel me lo trasforma in un message
            ' devo solo decidere se a questo punto deve uscire o meno dal Sensor.
            If CType(e.ClickedItem, TTMenuItem).Type = TTMenuItem.enType.SPX_USE Then
                Exit Sub
            End If
            ExePath = CType(e.ClickedItem, TTMenuItem).ExePath
            DefaultEntry = CType(e.ClickedItem, TTMenuItem).IDEntryName
            Me.SaveCfg()
        End Sub

        Public Sub SaveCfg()
            Dim BtnTypeString As String

            If Me.TypeOfBtn = enType.SPX Then
                BtnTypeString = TTButtonMenu.SPX
            Else
                BtnTypeString = TTButtonMenu.USER
            End If

            ' This rewrites INFO as "type|ID|DefaultEntry" in InfosOrder order. The type string
            ' is USER or SPX, so GetBtnType reads it back. ID is the text or message ID as read,
            ' not its translation. DefaultEntry holds an entry key, which the constructor looks up
            ' again.
            ConfigurationFile(SectionName, INFO) = BtnTypeString & _
                                                    FIELD_SEPARATOR & _
                                                    ID & _
                                                    FIELD_SEPARATOR & _
                                                    DefaultEntry
        End Sub

        Private Sub BtnMenuItem_CloseMenu() Handles BtnMenuItem.CloseMenu
            Me.ContextMenuStrip.Close()
        End Sub

        Private Sub BtnMenuItem_GotFocusOnButton()
            Me.Focus()
        End Sub

        ''' <summary>
        ''' This relays an SPX_USE message to every listener of the shared UserItemClicked.
        ''' </summary>
        Private Sub BtnMenuItem_ItemClicked(ByVal MessageID As String)
            RaiseEvent UserItemClicked(MessageID)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' A lower count only affects buttons created afterwards; existing buttons keep their
            ' position.
            HowManyBtn -= 1

            ' se mi dimentico di decrementarlo con una delle destroy anomale non catturate allora questo 
            ' assicura che non vada in negativo, dato che se dovesse capitarmi, non succede nulla.
            If HowManyBtn < 0 Then
                HowManyBtn = 0
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
