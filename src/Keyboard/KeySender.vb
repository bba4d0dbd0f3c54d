' Produces synthetic keyboard input through coredll.dll: modifiers and named keys go through
' keybd_event as virtual-key presses, and characters go through PostKeybdMessage as a down post
' followed by an up post. SendKeySequence parses a SendKeys-style string into these calls. It
' tracks Shift, Control and Alt in a local three-entry array where 0 means up, 1 to 4 means the
' parenthesis group holding the key, and 5 means a one-shot prefix. A separate shared
' _modifierState, written by PressShift and ReleaseShift, lets SendCharacter(UInteger) uppercase
' while Shift is held. The shared constructor fills that array and the name table that
' LookupKeyCode searches.
Imports System.Runtime.InteropServices
Imports App.Resources2

Namespace Keyboard
    Friend Class KeySender

#Region "Constants and state"
        ''' <summary>
        ''' Windows virtual-key codes for Shift, Control and Alt (VK_MENU), which UpdateModifiers
        ''' and the prefix cases below press and release.
        ''' </summary>
        Private Const VkShift As Integer = 16
        Private Const VkControl As Integer = 17
        Private Const VkMenu As Integer = 18

        'indexes into the modifier state array
        Private Const IndexShift As Integer = 0
        Private Const IndexControl As Integer = 1
        Private Const IndexAlt As Integer = 2

        ''' <summary>
        ''' keybd_event flag values: 0 presses the key, and 2 (KEYEVENTF_KEYUP) releases it.
        ''' </summary>
        Private Const KeyDownFlag As Integer = 0
        Private Const KeyUpFlag As Integer = 2
        'state value of a modifier that is held down, above the deepest group level (4)
        Private Const ModifierHeld As Integer = 5

        ''' <summary>
        ''' Modifier state kept between calls and indexed by IndexShift, IndexControl and IndexAlt.
        ''' Apart from the shared constructor, only PressShift and ReleaseShift write it;
        ''' SendKeySequence never touches it.
        ''' </summary>
        Private Shared _modifierState As Byte()
        ''' <summary>
        ''' Name-to-virtual-key table built by the shared constructor and searched by LookupKeyCode;
        ''' several names may share one code.
        ''' </summary>
        Private Shared _keyTable As KeyTableEntry()
#End Region

#Region "Entrypoints"

        ''' <summary>
        ''' Posts a virtual-key press or release for bVk; every call in this class passes 0 for the
        ''' scan code and the extra info.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="keybd_event", SetLastError:=True)>
        Friend Shared Sub keybd_event(ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
        End Sub

        ''' <summary>
        ''' Posts characters rather than virtual keys: SendKeyStroke and SendCharacter both call it
        ''' with vKey 0, a hwnd of -1, and one-entry character and shift-state arrays.
        ''' </summary>
        <DllImport("coredll.dll", EntryPoint:="PostKeybdMessage")>
        Private Shared Function PostKeybdMessage(ByVal hwnd As Integer, ByVal vKey As UInteger, ByVal flags As UInteger, ByVal characterCount As UInteger, ByVal shiftStates As UInteger(), ByVal characters As UInteger()) As Boolean
        End Function

#End Region

#Region "Constructors"
        Private Sub New()
            'needed so that this class can not be instantiated
        End Sub
#End Region

#Region "Private helpers"
        'maps a key name to its virtual key value
        Private Shared Function LookupKeyCode(ByVal key As String) As Integer
            ' Linear scan that ignores case under the invariant culture; the first matching entry
            ' wins, so a later entry with the same name is never reached.
            For lp As Integer = 0 To _keyTable.Length - 1
                If String.Compare(_keyTable(lp)._name, key, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    Return _keyTable(lp)._code
                End If
            Next
            ' -1 tells SendKeySequence the name is unknown, since every code in the table is
            ' non-negative.
            Return -1
        End Function

        ''' <summary>
        ''' Sends a key-up for each modifier whose state equals level and sets that state to 0.
        ''' Passing ModifierHeld ends one-shot prefixes; passing a group level closes that group.
        ''' </summary>
        Private Shared Sub ReleaseModifiers(ByVal modifiers As Byte(), ByVal level As Integer)
            UpdateModifiers(modifiers, level, 0)
        End Sub

        ''' <summary>
        ''' For each modifier whose state equals level, the state becomes update. A key-up is sent
        ''' only when update is 0, so moving a held modifier to another level sends nothing and the
        ''' key stays down. Example: for "+(ab)", '+' sets Shift to 5, '(' moves it to 1, the
        ''' ReleaseModifiers(5) after 'a' and 'b' finds nothing, and ')' releases level 1.
        ''' </summary>
        Private Shared Sub UpdateModifiers(ByVal modifiers As Byte(), ByVal level As Integer, ByVal update As Byte)
            If modifiers(IndexShift) = level Then
                If update = 0 Then
                    KeyEvent(VkShift, KeyUpFlag)
                End If
                modifiers(IndexShift) = update
            End If
            If modifiers(IndexControl) = level Then
                If update = 0 Then
                    KeyEvent(VkControl, KeyUpFlag)
                End If
                modifiers(IndexControl) = update
            End If
            If modifiers(IndexAlt) = level Then
                If update = 0 Then
                    KeyEvent(VkMenu, KeyUpFlag)
                End If
                modifiers(IndexAlt) = update
            End If
        End Sub

        ''' <summary>
        ''' Wraps keybd_event with scan code 0 and no extra info; flags is KeyDownFlag or KeyUpFlag.
        ''' </summary>
        Private Shared Sub KeyEvent(ByVal vk As Byte, ByVal flags As Integer)
            keybd_event(vk, 0, flags, 0)
        End Sub
#End Region

#Region "Public functions to Control the Emulation of keyboard"
        ''' <summary>
        ''' Sends a SendKeys-style string. + ^ % hold Shift, Control and Alt for the next keystroke
        ''' only, parentheses extend them over a group, ~ is Enter, {name} or {name n} presses a named
        ''' key n times, and {}} sends '}'. On an ArgumentException or FormatException, keys already
        ''' sent stay sent, and held modifiers are still released.
        ''' </summary>
        Public Shared Sub SendKeySequence(ByVal str As String)
            ' Local to this call and all zero at start, so a sequence neither sees nor changes the
            ' shared _modifierState that PressShift sets.
            Dim modifiers(2) As Byte
            Dim currentCharacter As Char
            Dim closingIndex As Integer
            Dim position As Integer = 0
            ' Current group depth, 0 to 4; each level also tags the modifiers it holds in the
            ' modifiers array.
            Dim parenthesisLevel As Byte = 0

            Try
                ' position points at the character being handled. Each branch leaves it on the
                ' last character it consumed, and the increment at the end of the loop steps past
                ' that character.
                While position < str.Length
                    currentCharacter = str.Chars(position)

                    Select Case currentCharacter
                        Case "("c
                            ' A fifth nested '(' is rejected, which keeps group levels in 1 to 4
                            ' so they never collide with ModifierHeld (5).
                            If parenthesisLevel > 3 Then Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12688))
                            parenthesisLevel = CByte(parenthesisLevel + 1)
                            ' Modifiers pressed by a prefix just before the '(' move to the new
                            ' level, so they stay down for the whole group instead of for one
                            ' keystroke; in "^(ab)" Control goes from 5 to 1 here.
                            UpdateModifiers(modifiers, ModifierHeld, parenthesisLevel)
                        Case ")"c
                            If parenthesisLevel < 1 Then Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12720))
                            ' Key-up for every modifier tied to this level; an unmatched ')' has
                            ' already thrown above.
                            ReleaseModifiers(modifiers, parenthesisLevel)
                            parenthesisLevel = CByte(parenthesisLevel - 1)
                        Case "+"c
                            ' Shift
                            If modifiers(IndexShift) <> 0 Then Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12754))
                            ' A modifier already down, whether by a prefix or by an open group,
                            ' cannot be pressed again, so "++a" and "+(+a)" both throw just above.
                            modifiers(IndexShift) = ModifierHeld
                            KeyEvent(VkShift, KeyDownFlag)
                        Case "^"c
                            ' Control
                            If modifiers(IndexControl) <> 0 Then Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12804))
                            modifiers(IndexControl) = ModifierHeld
                            KeyEvent(VkControl, KeyDownFlag)
                        Case "%"c
                            ' Alt
                            If modifiers(IndexAlt) <> 0 Then Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12854))
                            modifiers(IndexAlt) = ModifierHeld
                            KeyEvent(VkMenu, KeyDownFlag)
                        Case "~"c
                            ' Return key.
                            SendKeyStroke(13, modifiers)
                        Case "{"c
                            position += 1
                            ' Searches from the first character after '{'; for "{X 2}" starting at
                            ' position 0, position becomes 1 and closingIndex becomes 4.
                            closingIndex = str.IndexOf("}"c, position)
                            If closingIndex < 0 Then
                                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12904))
                            End If

                            Dim keys As String
                            ' Text between the braces; it is empty only for "{}", which must then
                            ' be followed by a second '}'.
                            keys = str.Substring(position, closingIndex - position)

                            If keys.Length = 0 Then
                                ' Moves onto the character after the first '}'; for "{}}" position
                                ' goes from 1 to 2, the second '}', and the loop increment then
                                ' steps past it.
                                position += 1

                                If str.Length > position AndAlso str.Chars(position) = "}"c Then
                                    ' 125 is the character code of '}', posted as a character, so
                                    ' any one-shot prefix is released after it.
                                    SendKeyStroke(125, modifiers)
                                Else
                                    Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12938))
                                End If
                            Else
                                ' We know that at least one character is enclosed in curly braces.
                                position += keys.Length

                                Dim totalKeyPresses As Integer
                                Dim items() As String
                                Dim keyCode As Integer
                                Dim keyPress As Integer

                                ' Advancing position by the text length left it on the closing
                                ' '}'. The split is on single spaces, so "X 2" gives two items,
                                ' while "X  2" gives three (with an empty item between the spaces)
                                ' and is rejected below.
                                items = keys.Split(New Char() {" "c})

                                If items.Length > 2 Then
                                    Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(12992))
                                End If
                                ' Convert.ToInt32 throws FormatException on non-numeric text, and
                                ' a count of 0 or less makes the loop below send nothing.
                                If items.Length = 2 Then
                                    ' Get the first element as the key
                                    keys = items(0)
                                    ' Get the next element as the number of times to repeat input
                                    totalKeyPresses = Convert.ToInt32(items(1))
                                Else
                                    totalKeyPresses = 1
                                End If

                                ' Names are tried first. isVirtualKey is fixed before the
                                ' fallback, so a single character that is not a name is still
                                ' posted as a character.
                                keyCode = LookupKeyCode(keys)
                                Dim isVirtualKey As Boolean = keyCode >= 0

                                If keyCode < 0 Then
                                    ' Couldn't map the key.
                                    If keys.Length = 1 Then
                                        ' Keeps the low byte of the character's code unit: 'x'
                                        ' (120) stays 120, while a character above 255 loses its
                                        ' high byte.
                                        keyCode = CByte(AscW(keys.Chars(0)) And &HFF)
                                    Else
                                        ' An unknown name longer than one character throws, with
                                        ' the name placed between two message fragments.
                                        Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13054) & keys & ProcessMemoryHelper.ReadEncodedString(13076))
                                    End If
                                End If
                                ' With a prefix, as in "+{X 3}", both branches release the
                                ' modifier after the first press, so only that press is shifted.
                                ' Inside a group the modifier is not at ModifierHeld, so it stays
                                ' down for all three presses.
                                For keyPress = 0 To totalKeyPresses - 1
                                    If isVirtualKey Then
                                        ' A named key is a virtual key, pressed and released as
                                        ' the real key is, then a bare prefix is released.
                                        PressKey(CByte(keyCode))
                                        ReleaseKey(CByte(keyCode))
                                        ' A named key is a full virtual-key press and release, and
                                        ' then one-shot prefixes end just as they do after a
                                        ' character.
                                        ReleaseModifiers(modifiers, ModifierHeld)
                                    Else
                                        SendKeyStroke(CByte(keyCode), modifiers)
                                    End If
                                Next
                            End If
                        Case Else
                            ' Any other character, including letters and digits, is posted as its
                            ' low byte through SendKeyStroke.
                            SendKeyStroke(CByte(AscW(currentCharacter) And &HFF), modifiers)
                    End Select
                    position += 1
                End While
            Finally
                ' if a SHIFT, CTRL or ALT key is still held, by a prefix or by a group that an
                ' error left open, release it.
                While parenthesisLevel > 0
                    ' Closes any groups left open, deepest first. For example, after "(+(a" Shift
                    ' sits at level 2 and is released here; level 1 holds nothing.
                    ReleaseModifiers(modifiers, parenthesisLevel)
                    parenthesisLevel = CByte(parenthesisLevel - 1)
                End While
                ' Releases prefixes that no keystroke consumed, as after a trailing "+" or "^".
                ReleaseModifiers(modifiers, ModifierHeld)
            End Try
        End Sub

        ''' <summary>
        ''' Posts keyCode as a character with a down post and an up post, then ends any one-shot
        ''' prefix; a modifier held by a group is left down.
        ''' </summary>
        Friend Shared Sub SendKeyStroke(ByVal keyCode As Byte, ByVal modifiers As Byte())
            Dim keyDownState As UInteger = 128UI
            Dim keyUpState As UInteger = 131072UI
            Dim characters(0) As UInteger
            Dim shiftStates(0) As UInteger
            shiftStates(0) = keyDownState
            characters(0) = keyCode
            Dim upStates As UInteger() = New UInteger() {keyUpState}
            Dim hwnd As Integer = -1

            ' keydown
            PostKeybdMessage(hwnd, 0UI, keyDownState, CUInt(characters.Length), shiftStates, characters)

            ' The up post carries no character, so characters(0) is zeroed once the down post has
            ' used it.
            characters(0) = 0UI

            ' keyup
            PostKeybdMessage(hwnd, 0UI, keyUpState, 1UI, upStates, characters)

            ' If necessary, release modifier keys.
            ReleaseModifiers(modifiers, ModifierHeld)
        End Sub

        ''' <summary>
        ''' Uses the shared _modifierState, so after PressShift the character is uppercased until
        ''' ReleaseShift.
        ''' </summary>
        Friend Shared Sub SendCharacter(ByVal character As UInteger)
            SendCharacter(character, _modifierState)
        End Sub

        ''' <summary>
        ''' Unlike SendKeyStroke, this sends no modifier key-ups and changes no state; the modifiers
        ''' array only decides whether to uppercase.
        ''' </summary>
        Friend Shared Sub SendCharacter(ByVal character As UInteger, ByVal modifiers As Byte())
            Dim keyDownState As UInteger = 128UI
            Dim keyUpState As UInteger = 131072UI
            Dim characters(0) As UInteger
            Dim shiftStates(0) As UInteger
            shiftStates(0) = keyDownState
            Dim c As Char
            Dim upper As String
            If modifiers(IndexShift) = ModifierHeld Then
                ' Only the low 16 bits are used as a char, and the first char of its uppercase
                ' string replaces character; for example, 97 ('a') becomes 65 ('A').
                c = ChrW(CInt(character And &HFFFFUI))
                upper = c.ToString().ToUpper()
                character = AscW(upper.ToCharArray()(0))
            End If
            characters(0) = character
            Dim upStates(0) As UInteger
            Dim hwnd As Integer = -1

            PostKeybdMessage(hwnd, 0UI, keyDownState, CUInt(characters.Length), shiftStates, characters)

            characters(0) = 0UI

            PostKeybdMessage(hwnd, 0UI, keyUpState, 1UI, upStates, characters)
        End Sub
#End Region

#Region "Public Internal Functions"
        ''' <summary>
        ''' Presses Shift and records it as ModifierHeld in the shared state, where it stays across
        ''' calls until ReleaseShift. Any failure is rethrown as ArgumentException with a message
        ''' from ReadEncodedString.
        ''' </summary>
        Public Shared Sub PressShift()
            Try
                keybd_event(VkShift, 0, KeyDownFlag, 0)
                _modifierState(IndexShift) = ModifierHeld
            Catch
                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13122))
            End Try
        End Sub

        ''' <summary>
        ''' Counterpart of PressShift: sends the Shift key-up and sets the state back to 0, so
        ''' SendCharacter stops uppercasing.
        ''' </summary>
        Public Shared Sub ReleaseShift()
            Try
                keybd_event(VkShift, 0, KeyUpFlag, 0)
                _modifierState(IndexShift) = 0
            Catch
                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13154))
            End Try
        End Sub

        ''' <summary>
        ''' Virtual-key press with no state tracking; SendKeySequence pairs it with ReleaseKey for
        ''' named keys.
        ''' </summary>
        Public Shared Sub PressKey(ByVal key As Byte)
            keybd_event(key, 0, KeyDownFlag, 0)
        End Sub

        Public Shared Sub ReleaseKey(ByVal key As Byte)
            keybd_event(key, 0, KeyUpFlag, 0)
        End Sub

        ''' <summary>
        ''' Runs a fixed string from ReadEncodedString through SendKeySequence, so that string
        ''' follows the same syntax and can throw the same errors.
        ''' </summary>
        Public Shared Sub SendDefaultSequence()
            SendKeySequence(ProcessMemoryHelper.ReadEncodedString(13186))
        End Sub

        ''' <summary>
        ''' The order is Control down, C down, C up, Control up, so the letter goes down and up
        ''' while Control is held. Keys.C is the Windows Forms key code for the letter, narrowed to
        ''' a Byte.
        ''' </summary>
        Public Shared Sub SendCopy()
            Try
                keybd_event(VkControl, 0, KeyDownFlag, 0)
                keybd_event(Keys.C, 0, KeyDownFlag, 0)
                keybd_event(Keys.C, 0, KeyUpFlag, 0)
                keybd_event(VkControl, 0, KeyUpFlag, 0)
            Catch
                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13198))
            End Try
        End Sub

        ''' <summary>
        ''' Same four-step order as SendCopy, using V.
        ''' </summary>
        Public Shared Sub SendPaste()
            Try
                keybd_event(VkControl, 0, KeyDownFlag, 0)
                keybd_event(Keys.V, 0, KeyDownFlag, 0)
                keybd_event(Keys.V, 0, KeyUpFlag, 0)
                keybd_event(VkControl, 0, KeyUpFlag, 0)
            Catch
                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13228))
            End Try
        End Sub

        ''' <summary>
        ''' Same four-step order as SendCopy, using X.
        ''' </summary>
        Public Shared Sub SendCut()
            Try
                keybd_event(VkControl, 0, KeyDownFlag, 0)
                keybd_event(Keys.X, 0, KeyDownFlag, 0)
                keybd_event(Keys.X, 0, KeyUpFlag, 0)
                keybd_event(VkControl, 0, KeyUpFlag, 0)
            Catch
                Throw New ArgumentException(ProcessMemoryHelper.ReadEncodedString(13260))
            End Try
        End Sub
#End Region

#Region "Statics"
        ''' <summary>
        ''' Runs before the first use of any shared member, so _modifierState starts all zero
        ''' (nothing held) and the name table exists before LookupKeyCode is called.
        ''' </summary>
        Shared Sub New()
            _modifierState = New Byte(2) {}

            ' Each entry pairs a name from ReadEncodedString with a virtual-key code. Several
            ' entries share a code (three use &H8), which lets different names press the same key.
            _keyTable = New KeyTableEntry() {
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13288), &HD),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13302), &H9),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13312), &H1B),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13322), &H1B),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13338), &H24),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13350), &H23),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13360), &H25),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13372), &H27),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13386), &H26),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13394), &H28),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13406), &H21),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13418), &H22),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13430), &H90),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13448), &H91),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13472), &H2C),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13486), &H3),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13500), &H8),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13522), &H8),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13534), &H8),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13542), &HC),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13556), &H14),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13576), &H2D),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13586), &H2D),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13602), &H2E),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13612), &H2E),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13628), &H2F),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13640), &H70),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13648), &H71),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13656), &H72),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13664), &H73),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13672), &H74),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13680), &H75),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13688), &H76),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13696), &H77),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13704), &H78),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13712), &H79),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13722), &H7A),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13732), &H7B),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13742), &H7C),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13752), &H7D),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13762), &H7E),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13772), &H7F),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13782), &H6A),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13802), &H6B),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13812), &H6D),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13832), &H6F),
                New KeyTableEntry(ProcessMemoryHelper.ReadEncodedString(13848), &H6B)
            }
        End Sub
#End Region

        ''' <summary>
        ''' Plain name/code pair; the fields are Friend so that LookupKeyCode reads them directly.
        ''' </summary>
        Private Class KeyTableEntry
            Friend _name As String
            Friend _code As Integer

            Public Sub New(ByVal name As String, ByVal code As Integer)
                _name = name
                _code = code
            End Sub
        End Class

    End Class
End Namespace
