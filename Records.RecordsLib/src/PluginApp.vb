''' <summary>
''' Keeps the state that the application and its plugins share in Shared fields, reached through
''' Shared properties, so every caller reads and writes one common set of objects. The shared
''' constructor runs once, before the first use of any shared member. It builds the two key tables
''' and the helper objects. The configuration, main form, paths and version stay Nothing until a
''' host assigns them. RefreshForm and ShowConfig only raise shared events, so the subscribers
''' decide what happens. The nested Colors class fills its own fields from the framework's known
''' colors.
''' </summary>
Public Class PluginApp


    ' Spezifiziert den Style der 
    ' Dialoge und Eingabeboxen
    Public Enum VisualStyles
        ''' <summary>
        ''' Classic is 0, XPStyle is 1, VistaStyle is 2 and VistaStyle2 is 3. These four are the
        ''' only distinct values, and every later member is an alias equal to one of them. The
        ''' shared constructor never assigns _VisualStyle, so VisualStyle reads 0, which is Classic,
        ''' until a caller sets it.
        ''' </summary>
        Classic
        XPStyle
        VistaStyle
        VistaStyle2
        ''' <summary>
        ''' Each alias stores its target's number, so XP, Standard, ClassicXP, Compact and Flat all
        ''' hold 1 and compare equal to XPStyle. Code that branches on VisualStyle cannot tell which
        ''' alias was assigned. Turning such a value back into text may give any of the names that
        ''' share it.
        ''' </summary>
        XP = XPStyle
        Standard = XPStyle
        ClassicXP = XPStyle
        Compact = XPStyle
        Flat = XPStyle
        ''' <summary>
        ''' Old holds 0, the same value as Classic.
        ''' </summary>
        Old = Classic
        ''' <summary>
        ''' Vista, VistaGlass and LunaBlue hold 2, the value of VistaStyle, so any comparison or
        ''' Select Case on VisualStyle treats all four names as one style.
        ''' </summary>
        Vista = VistaStyle
        VistaGlass = VistaStyle
        LunaBlue = VistaStyle
        ''' <summary>
        ''' Vista2 through Metalic hold 3, the value of VistaStyle2. For example, after VisualStyle
        ''' = Metalic, the test VisualStyle = VisualStyles.VistaDark gives True.
        ''' </summary>
        Vista2 = VistaStyle2
        VistaNonGlass = VistaStyle2
        VistaDark = VistaStyle2
        VistaClass = VistaStyle2
        Metalic = VistaStyle2
    End Enum

    ' Delegaten
    Public Delegate Sub OnRefreshFormEventHandler()
    ''' <summary>
    ''' Both handler delegates take no arguments, so subscribers get no sender or data and must read
    ''' what they need from the shared properties of this class.
    ''' </summary>
    Public Delegate Sub OnShowConfigEventHandler()

    ' Private Member
    Private Shared _Config As Config
    ''' <summary>
    ''' The plugins, session, utilities, script and virtual file system objects are created once in
    ''' the shared constructor and have no setters. Each one therefore lives for the whole process,
    ''' and every caller shares the same instance.
    ''' </summary>
    Private Shared _Plugins As Plugins
    Private Shared _Script As PluginScript
    Private Shared _Session As PluginSession
    Private Shared _Utils As PluginUtils
    Private Shared _VirtualFileSystem As VirtualFileSystem

    ''' <summary>
    ''' Nothing in this class assigns the form. It stays Nothing until a host stores its main form
    ''' through the Form setter.
    ''' </summary>
    Private Shared _Form As MainFormBase
    ''' <summary>
    ''' Both key tables are built by the shared constructor and use the same 89 key names, so a name
    ''' taken from _KeyList can be looked up in _KeyCode.
    ''' </summary>
    Private Shared _KeyList As ConfigItemCollection
    Private Shared _KeyCode As Dictionary(Of String, Keys)

    ''' <summary>
    ''' Neither path gets a value here. SessionFile combines _SessionPath with a fixed file name on
    ''' each read.
    ''' </summary>
    Private Shared _SessionPath As String
    Private Shared _DataPath As String
    ''' <summary>
    ''' Holds the thread that ran the shared constructor, which is whichever thread first touched a
    ''' shared member of PluginApp.
    ''' </summary>
    Private Shared _Thread As System.Threading.Thread
    ''' <summary>
    ''' Holds a reference only. No code here checks that the stored control is one of the entries in
    ''' _Controls.
    ''' </summary>
    Private Shared _ActiveControl As PluginControl
    Private Shared _Controls As List(Of PluginControl)
    ''' <summary>
    ''' Left at its default of 0, which is VisualStyles.Classic.
    ''' </summary>
    Private Shared _VisualStyle As VisualStyles
    ''' <summary>
    ''' Nothing until a host assigns Version.
    ''' </summary>
    Private Shared _Version As String

    ''' <summary>
    ''' Starts as a fresh instance from the shared constructor, so it is not Nothing unless a caller
    ''' assigns Nothing through the setter.
    ''' </summary>
    Private Shared _DialogManager As DialogManager
    ''' <summary>
    ''' Plain storage for an exception. The shared constructor clears it, and only callers of the
    ''' LastException setter change it afterwards.
    ''' </summary>
    Private Shared _LastException As Exception

    ' Events
    Public Shared Event OnRefreshForm As OnRefreshFormEventHandler
    ''' <summary>
    ''' Shared events belong to the type, so a handler stays attached, and its target stays
    ''' reachable, until RemoveHandler removes it.
    ''' </summary>
    Public Shared Event OnShowConfig As OnShowConfigEventHandler

    ' Properties
    Public Shared Property Config() As Config
        Get
            ' Config has a setter, while most helper objects do not. It starts as Nothing, and
            ' readers get Nothing until the host assigns a configuration.
            Return _Config
        End Get
        Set(ByVal value As Config)
            _Config = value
        End Set
    End Property

    Public Shared ReadOnly Property Plugins() As Plugins
        Get
            ' Read-only, so callers can use and change the Plugins object but cannot swap it for a
            ' different one.
            Return _Plugins
        End Get
    End Property

    Public Shared ReadOnly Property Script() As PluginScript
        Get
            ' Always the script object created by the shared constructor, because the field has no
            ' other writer.
            Return _Script
        End Get
    End Property

    Public Shared ReadOnly Property VFS() As VirtualFileSystem
        Get
            ' Exposes _VirtualFileSystem under the shorter name VFS. The instance is fixed for the
            ' process like the other helpers.
            Return _VirtualFileSystem
        End Get
    End Property

    Public Shared ReadOnly Property Session() As PluginSession
        Get
            ' Always the PluginSession built in the shared constructor. Whatever state it carries
            ' is shared by every caller.
            Return _Session
        End Get
    End Property

    Public Shared ReadOnly Property Utils() As PluginUtils
        Get
            ' A single shared PluginUtils instance, created once and never replaced.
            Return _Utils
        End Get
    End Property

    Public Shared Property Form() As MainFormBase
        Get
            ' Returns whatever form was last stored, or Nothing if none has been.
            Return _Form
        End Get
        Set(ByVal value As MainFormBase)
            _Form = value
        End Set
    End Property

    Public Shared Property DataPath() As String
        Get
            ' Returns the value last assigned. There is no default, and nothing here checks the
            ' text.
            Return _DataPath
        End Get
        Set(ByVal value As String)
            _DataPath = value
        End Set
    End Property

    Public Shared Property SessionPath() As String
        Get
            ' Read by SessionFile on every access, so changing this value also changes SessionFile
            ' at once.
            Return _SessionPath
        End Get
        Set(ByVal value As String)
            _SessionPath = value
        End Set
    End Property

    Public Shared ReadOnly Property SessionFile() As String
        Get
            ' Builds the path on each read with Path.Combine, so it always follows the current
            ' SessionPath. For example, SessionPath C:\Rec gives C:\Rec\Records.session. If
            ' SessionPath is still Nothing, Path.Combine throws ArgumentNullException.
            Return System.IO.Path.Combine(_SessionPath, "Records.session")
        End Get
    End Property

    Public Shared ReadOnly Property KeyList() As ConfigItemCollection
        Get
            ' Returns the collection itself, not a copy. Entries that a caller adds or removes
            ' change the list for every later reader.
            Return _KeyList
        End Get
    End Property

    Public Shared ReadOnly Property KeyCode() As Dictionary(Of String, Keys)
        Get
            ' Returns the live dictionary. It uses the default string comparer, so lookups are
            ' case-sensitive: KeyCode("Esc") gives Keys.Escape, while the indexer with "esc"
            ' throws KeyNotFoundException. TryGetValue avoids that exception for names from
            ' outside.
            Return _KeyCode
        End Get
    End Property

    Public Shared ReadOnly Property Thread() As System.Threading.Thread
        Get
            ' Fixed at the moment the shared constructor ran. It does not follow the thread that
            ' reads it.
            Return _Thread
        End Get
    End Property

    Public Shared Property ActiveControl() As PluginControl
        Get
            ' Any PluginControl, or Nothing, can be stored here. The starting value is Nothing.
            Return _ActiveControl
        End Get
        Set(ByVal value As PluginControl)
            _ActiveControl = value
        End Set
    End Property

    Public Shared ReadOnly Property Controls() As List(Of PluginControl)
        Get
            ' The same List instance for the whole process. This class never adds to it, so all
            ' entries come from callers, and every change is seen by every reader.
            Return _Controls
        End Get
    End Property

    Public Shared Property VisualStyle() As VisualStyles
        Get
            ' Reads Classic until a caller sets a style, because the field is never initialised.
            Return _VisualStyle
        End Get
        Set(ByVal value As VisualStyles)
            _VisualStyle = value
        End Set
    End Property

    Public Shared Property Version() As String
        Get
            ' Nothing until the setter is called.
            Return _Version
        End Get
        Set(ByVal value As String)
            _Version = value
        End Set
    End Property

    Public Shared Property DialogManager() As DialogManager
        Get
            ' The instance created by the shared constructor unless a caller has replaced it.
            Return _DialogManager
        End Get
        Set(ByVal value As DialogManager)
            _DialogManager = value
        End Set
    End Property

    Public Shared Property LastException() As Exception
        Get
            ' Returns the last stored exception. Nothing in this class records exceptions by
            ' itself.
            Return _LastException
        End Get
        Set(ByVal value As Exception)
            _LastException = value
        End Set
    End Property

    ' Konstruktor
    Shared Sub New()
        ' Runs once per application domain, before the first access to any shared member. The key
        ' tables are filled first. A repeated name in _KeyCode would make Dictionary.Add throw
        ' inside the type initializer, and every later access to PluginApp would then fail with
        ' TypeInitializationException.
        InitializeKeyList()
        InitializeKeyCode()

        ' Config starts as Nothing, and readers get Nothing until the Config setter is called.
        _Config = Nothing
        ' Each helper is created exactly once here, because its property has no setter to replace
        ' it later.
        _Plugins = New Plugins
        _Session = New PluginSession
        _Utils = New PluginUtils
        _VirtualFileSystem = New VirtualFileSystem
        _Script = New PluginScript

        ' Captures the thread that triggered this shared constructor, not necessarily the thread
        ' that later reads Thread.
        _Thread = System.Threading.Thread.CurrentThread
        _ActiveControl = Nothing
        ' Starts empty. Callers fill it through the Controls property.
        _Controls = New List(Of PluginControl)

        ' Gives DialogManager a working instance from the start, so readers do not have to wait
        ' for a host assignment.
        _DialogManager = New DialogManager
        ' No exception is recorded at start-up.
        _LastException = Nothing
    End Sub

    ' Funktionen
    Public Shared Sub RefreshForm()
        ' RaiseEvent does nothing when no handler is attached. Otherwise the handlers run in turn
        ' on the calling thread before RefreshForm returns. An exception from one handler reaches
        ' the caller and skips the handlers after it.
        RaiseEvent OnRefreshForm()
    End Sub

    Public Shared Sub ShowConfig()
        ' Works like RefreshForm: PluginApp only signals, and the subscribed handler decides how
        ' the configuration is shown.
        RaiseEvent OnShowConfig()
    End Sub

    ' Help-Dictionary für die Initialisierung
    Private Shared Sub InitializeKeyList()
        ' Builds a new collection every time it runs. Each entry passes a key name, a second text,
        ' an empty string and False. The key names match the keys added by InitializeKeyCode one
        ' for one, 89 in each table.
        _KeyList = New ConfigItemCollection
        With _KeyList
            .Add("Enter", "Enter", "", False)
            .Add("Space", "Space", "", False)

            ' The arrow keys use arrow symbols as their second text, while their names stay Up,
            ' Down, Left and Right so they match the KeyCode entries.
            .Add("Up", "↑", "", False)
            .Add("Down", "↓", "", False)
            .Add("Left", "←", "", False)
            .Add("Right", "→", "", False)

            .Add("PageDown", "PageDown", "", False)
            .Add("PageUp", "PageUp", "", False)

            ' For the letters A to Z the name and the second text are the same, and each matches
            ' the Keys member of that letter.
            .Add("A", "A", "", False)
            .Add("B", "B", "", False)
            .Add("C", "C", "", False)
            .Add("D", "D", "", False)
            .Add("E", "E", "", False)
            .Add("F", "F", "", False)
            .Add("G", "G", "", False)
            .Add("H", "H", "", False)
            .Add("I", "I", "", False)
            .Add("J", "J", "", False)
            .Add("K", "K", "", False)
            .Add("L", "L", "", False)
            .Add("M", "M", "", False)
            .Add("N", "N", "", False)
            .Add("O", "O", "", False)
            .Add("P", "P", "", False)
            .Add("Q", "Q", "", False)
            .Add("R", "R", "", False)
            .Add("S", "S", "", False)
            .Add("T", "T", "", False)
            .Add("U", "U", "", False)
            .Add("V", "V", "", False)
            .Add("W", "W", "", False)
            .Add("X", "X", "", False)
            .Add("Y", "Y", "", False)
            .Add("Z", "Z", "", False)

            ' The digit names keep the D prefix of Keys.D0 to Keys.D9, while the second text is
            ' the bare digit. For example, D7 pairs with 7.
            .Add("D0", "0", "", False)
            .Add("D1", "1", "", False)
            .Add("D2", "2", "", False)
            .Add("D3", "3", "", False)
            .Add("D4", "4", "", False)
            .Add("D5", "5", "", False)
            .Add("D6", "6", "", False)
            .Add("D7", "7", "", False)
            .Add("D8", "8", "", False)
            .Add("D9", "9", "", False)

            ' The short names Esc, Ins and Del are used here and in InitializeKeyCode, where they
            ' map to Keys.Escape, Keys.Insert and Keys.Delete.
            .Add("Esc", "Esc", "", False)
            .Add("Ins", "Ins", "", False)
            .Add("Del", "Del", "", False)
            .Add("End", "End", "", False)
            .Add("Home", "Home", "", False)

            .Add("BackSpace", "BackSpace", "", False)
            .Add("Tab", "Tab", "", False)

            ' For the punctuation keys, the name follows the Oem member used in InitializeKeyCode,
            ' while the second text is a separate character. For example, Plus pairs with ; here
            ' and with Keys.Oemplus there, and Semicolon pairs with : here and with
            ' Keys.OemSemicolon there.
            .Add("Minus", "-", "", False)
            .Add("Quotes", "^", "", False)
            .Add("Pipe", "\", "", False)
            .Add("Tilde", "@", "", False)
            .Add("OpenBrackets", "[", "", False)
            .Add("Plus", ";", "", False)
            .Add("Semicolon", ":", "", False)
            .Add("CloseBrackets", "]", "", False)
            .Add("Comma", ",", "", False)
            .Add("Period", ".", "", False)
            .Add("Question", "/", "", False)

            ' The function keys F1 to F12 use the same text in both fields.
            .Add("F1", "F1", "", False)
            .Add("F2", "F2", "", False)
            .Add("F3", "F3", "", False)
            .Add("F4", "F4", "", False)
            .Add("F5", "F5", "", False)
            .Add("F6", "F6", "", False)
            .Add("F7", "F7", "", False)
            .Add("F8", "F8", "", False)
            .Add("F9", "F9", "", False)
            .Add("F10", "F10", "", False)
            .Add("F11", "F11", "", False)
            .Add("F12", "F12", "", False)

            ' The keypad entries are named NumPad... and shown as Num(...), for example NumPadAdd
            ' as Num(+). This keeps them apart from the main digit row D0 to D9 and the Oem
            ' punctuation entries.
            .Add("NumPadDecimal", "Num(.)", "", False)
            .Add("NumPadAdd", "Num(+)", "", False)
            .Add("NumPadSubtract", "Num(-)", "", False)
            .Add("NumPadMultiply", "Num(*)", "", False)
            .Add("NumPadDivide", "Num(/)", "", False)
            .Add("NumPad0", "Num(0)", "", False)
            .Add("NumPad1", "Num(1)", "", False)
            .Add("NumPad2", "Num(2)", "", False)
            .Add("NumPad3", "Num(3)", "", False)
            .Add("NumPad4", "Num(4)", "", False)
            .Add("NumPad5", "Num(5)", "", False)
            .Add("NumPad6", "Num(6)", "", False)
            .Add("NumPad7", "Num(7)", "", False)
            .Add("NumPad8", "Num(8)", "", False)
            .Add("NumPad9", "Num(9)", "", False)
        End With
    End Sub

    ''' <summary>
    ''' Maps each key name to a System.Windows.Forms.Keys value with Dictionary.Add, which throws
    ''' ArgumentException on a repeated name, so each name appears exactly once. Resolving a name
    ''' from KeyList goes through this table, for example "Tab" to Keys.Tab.
    ''' </summary>
    Private Shared Sub InitializeKeyCode()
        _KeyCode = New Dictionary(Of String, System.Windows.Forms.Keys)
        With _KeyCode
            .Add("Up", Keys.Up)
            .Add("Down", Keys.Down)
            .Add("Left", Keys.Left)
            .Add("Right", Keys.Right)

            ' PageDown and PageUp map to Keys.Next and Keys.Prior. These share their values with
            ' Keys.PageDown and Keys.PageUp.
            .Add("PageDown", Keys.Next)
            .Add("PageUp", Keys.Prior)

            ' Space and Enter map to the Keys members of the same name.
            .Add("Space", Keys.Space)
            .Add("Enter", Keys.Enter)

            .Add("Esc", Keys.Escape)
            .Add("Ins", Keys.Insert)
            .Add("Del", Keys.Delete)
            .Add("End", Keys.End)
            .Add("Home", Keys.Home)

            ' BackSpace maps to Keys.Back, the Keys member for that key.
            .Add("BackSpace", Keys.Back)
            .Add("Tab", Keys.Tab)

            ' Each punctuation name maps to the Oem member it is named after, for example Tilde to
            ' Keys.Oemtilde and Question to Keys.OemQuestion. The names must match those in
            ' KeyList exactly, case included, for a lookup to succeed.
            .Add("Minus", Keys.OemMinus)
            .Add("Quotes", Keys.OemQuotes)
            .Add("Pipe", Keys.OemPipe)
            .Add("Tilde", Keys.Oemtilde)
            .Add("OpenBrackets", Keys.OemOpenBrackets)
            .Add("Plus", Keys.Oemplus)
            .Add("Semicolon", Keys.OemSemicolon)
            .Add("CloseBrackets", Keys.OemCloseBrackets)
            .Add("Comma", Keys.Oemcomma)
            .Add("Period", Keys.OemPeriod)
            .Add("Question", Keys.OemQuestion)

            ' The function keys map one to one onto Keys.F1 through Keys.F12.
            .Add("F1", Keys.F1)
            .Add("F2", Keys.F2)
            .Add("F3", Keys.F3)
            .Add("F4", Keys.F4)
            .Add("F5", Keys.F5)
            .Add("F6", Keys.F6)
            .Add("F7", Keys.F7)
            .Add("F8", Keys.F8)
            .Add("F9", Keys.F9)
            .Add("F10", Keys.F10)
            .Add("F11", Keys.F11)
            .Add("F12", Keys.F12)

            ' The digit-row keys D0 to D9 are kept separate from the keypad digits NumPad0 to
            ' NumPad9 further down.
            .Add("D0", Keys.D0)
            .Add("D1", Keys.D1)
            .Add("D2", Keys.D2)
            .Add("D3", Keys.D3)
            .Add("D4", Keys.D4)
            .Add("D5", Keys.D5)
            .Add("D6", Keys.D6)
            .Add("D7", Keys.D7)
            .Add("D8", Keys.D8)
            .Add("D9", Keys.D9)

            ' The letters map to the Keys members of the same name.
            .Add("A", Keys.A)
            .Add("B", Keys.B)
            .Add("C", Keys.C)
            .Add("D", Keys.D)
            .Add("E", Keys.E)
            .Add("F", Keys.F)
            .Add("G", Keys.G)
            .Add("H", Keys.H)
            .Add("I", Keys.I)
            .Add("J", Keys.J)
            .Add("K", Keys.K)
            .Add("L", Keys.L)
            .Add("M", Keys.M)
            .Add("N", Keys.N)
            .Add("O", Keys.O)
            .Add("P", Keys.P)
            .Add("Q", Keys.Q)
            .Add("R", Keys.R)
            .Add("S", Keys.S)
            .Add("T", Keys.T)
            .Add("U", Keys.U)
            .Add("V", Keys.V)
            .Add("W", Keys.W)
            .Add("X", Keys.X)
            .Add("Y", Keys.Y)
            .Add("Z", Keys.Z)

            ' The keypad operator keys map to Keys.Decimal, Add, Subtract, Multiply and Divide.
            ' These are the keypad members, not main-row Oem keys such as Keys.OemMinus used by
            ' Minus.
            .Add("NumPadDecimal", Keys.Decimal)
            .Add("NumPadAdd", Keys.Add)
            .Add("NumPadSubtract", Keys.Subtract)
            .Add("NumPadMultiply", Keys.Multiply)
            .Add("NumPadDivide", Keys.Divide)
            ' The keypad digits map to Keys.NumPad0 through Keys.NumPad9.
            .Add("NumPad0", Keys.NumPad0)
            .Add("NumPad1", Keys.NumPad1)
            .Add("NumPad2", Keys.NumPad2)
            .Add("NumPad3", Keys.NumPad3)
            .Add("NumPad4", Keys.NumPad4)
            .Add("NumPad5", Keys.NumPad5)
            .Add("NumPad6", Keys.NumPad6)
            .Add("NumPad7", Keys.NumPad7)
            .Add("NumPad8", Keys.NumPad8)
            .Add("NumPad9", Keys.NumPad9)
        End With
    End Sub

    ''' <summary>
    ''' Holds one public Shared Color field per listed name, each filled by the shared constructor
    ''' below from the System.Drawing.KnownColor of the same name. The fields are not ReadOnly, so
    ''' an assignment anywhere replaces the value for every user of PluginApp.Colors.
    ''' </summary>
    Public Class Colors
        ''' <summary>
        ''' The list mixes system colours such as ActiveBorder, Control and Window with named
        ''' colours such as AliceBlue, and all of them are filled the same way.
        ''' </summary>
        Public Shared ActiveBorder As Color
        Public Shared ActiveCaption As Color
        Public Shared ActiveCaptionText As Color
        Public Shared AliceBlue As Color
        Public Shared AntiqueWhite As Color
        Public Shared AppWorkspace As Color
        Public Shared Aqua As Color
        Public Shared Aquamarine As Color
        Public Shared Azure As Color
        Public Shared Beige As Color
        Public Shared Bisque As Color
        Public Shared Black As Color
        Public Shared BlanchedAlmond As Color
        Public Shared Blue As Color
        Public Shared BlueViolet As Color
        Public Shared Brown As Color
        Public Shared BurlyWood As Color
        Public Shared ButtonFace As Color
        Public Shared ButtonHighlight As Color
        Public Shared ButtonShadow As Color
        Public Shared CadetBlue As Color
        Public Shared Chartreuse As Color
        Public Shared Chocolate As Color
        ''' <summary>
        ''' Colors.Control is a Color field and has nothing to do with PluginApp.Controls, the list
        ''' of PluginControl objects.
        ''' </summary>
        Public Shared Control As Color
        Public Shared ControlDark As Color
        Public Shared ControlDarkDark As Color
        Public Shared ControlLight As Color
        Public Shared ControlLightLight As Color
        Public Shared ControlText As Color
        Public Shared Coral As Color
        Public Shared CornflowerBlue As Color
        Public Shared Cornsilk As Color
        Public Shared Crimson As Color
        Public Shared Cyan As Color
        Public Shared DarkBlue As Color
        Public Shared DarkCyan As Color
        Public Shared DarkGoldenrod As Color
        Public Shared DarkGray As Color
        Public Shared DarkGreen As Color
        Public Shared DarkKhaki As Color
        Public Shared DarkMagenta As Color
        Public Shared DarkOliveGreen As Color
        Public Shared DarkOrange As Color
        Public Shared DarkOrchid As Color
        Public Shared DarkRed As Color
        Public Shared DarkSalmon As Color
        Public Shared DarkSeaGreen As Color
        Public Shared DarkSlateBlue As Color
        Public Shared DarkSlateGray As Color
        Public Shared DarkTurquoise As Color
        Public Shared DarkViolet As Color
        Public Shared DeepPink As Color
        Public Shared DeepSkyBlue As Color
        ''' <summary>
        ''' Desktop is a system colour, like the Control and Window entries.
        ''' </summary>
        Public Shared Desktop As Color
        Public Shared DimGray As Color
        Public Shared DodgerBlue As Color
        Public Shared Firebrick As Color
        Public Shared FloralWhite As Color
        Public Shared ForestGreen As Color
        Public Shared Fuchsia As Color
        Public Shared Gainsboro As Color
        Public Shared GhostWhite As Color
        Public Shared Gold As Color
        Public Shared Goldenrod As Color
        Public Shared GradientActiveCaption As Color
        Public Shared GradientInactiveCaption As Color
        Public Shared Gray As Color
        Public Shared GrayText As Color
        Public Shared Green As Color
        Public Shared GreenYellow As Color
        Public Shared Highlight As Color
        Public Shared HighlightText As Color
        Public Shared Honeydew As Color
        Public Shared HotPink As Color
        Public Shared HotTrack As Color
        Public Shared InactiveBorder As Color
        Public Shared InactiveCaption As Color
        Public Shared InactiveCaptionText As Color
        Public Shared IndianRed As Color
        Public Shared Indigo As Color
        Public Shared Info As Color
        Public Shared InfoText As Color
        Public Shared Ivory As Color
        Public Shared Khaki As Color
        Public Shared Lavender As Color
        Public Shared LavenderBlush As Color
        Public Shared LawnGreen As Color
        Public Shared LemonChiffon As Color
        Public Shared LightBlue As Color
        Public Shared LightCoral As Color
        Public Shared LightCyan As Color
        Public Shared LightGoldenrodYellow As Color
        Public Shared LightGray As Color
        Public Shared LightGreen As Color
        Public Shared LightPink As Color
        Public Shared LightSalmon As Color
        Public Shared LightSeaGreen As Color
        Public Shared LightSkyBlue As Color
        Public Shared LightSlateGray As Color
        Public Shared LightSteelBlue As Color
        Public Shared LightYellow As Color
        Public Shared Lime As Color
        Public Shared LimeGreen As Color
        Public Shared Linen As Color
        Public Shared Magenta As Color
        Public Shared Maroon As Color
        Public Shared MediumAquamarine As Color
        Public Shared MediumBlue As Color
        Public Shared MediumOrchid As Color
        Public Shared MediumPurple As Color
        Public Shared MediumSeaGreen As Color
        Public Shared MediumSlateBlue As Color
        Public Shared MediumSpringGreen As Color
        Public Shared MediumTurquoise As Color
        Public Shared MediumVioletRed As Color
        ''' <summary>
        ''' Menu, MenuBar, MenuHighlight and MenuText are system colours and come from KnownColor
        ''' like the rest.
        ''' </summary>
        Public Shared Menu As Color
        Public Shared MenuBar As Color
        Public Shared MenuHighlight As Color
        Public Shared MenuText As Color
        Public Shared MidnightBlue As Color
        Public Shared MintCream As Color
        Public Shared MistyRose As Color
        Public Shared Moccasin As Color
        Public Shared NavajoWhite As Color
        Public Shared Navy As Color
        Public Shared OldLace As Color
        Public Shared Olive As Color
        Public Shared OliveDrab As Color
        Public Shared Orange As Color
        Public Shared OrangeRed As Color
        Public Shared Orchid As Color
        Public Shared PaleGoldenrod As Color
        Public Shared PaleGreen As Color
        Public Shared PaleTurquoise As Color
        Public Shared PaleVioletRed As Color
        Public Shared PapayaWhip As Color
        Public Shared PeachPuff As Color
        Public Shared Peru As Color
        Public Shared Pink As Color
        Public Shared Plum As Color
        Public Shared PowderBlue As Color
        Public Shared Purple As Color
        Public Shared Red As Color
        Public Shared RosyBrown As Color
        Public Shared RoyalBlue As Color
        Public Shared SaddleBrown As Color
        Public Shared Salmon As Color
        Public Shared SandyBrown As Color
        Public Shared ScrollBar As Color
        Public Shared SeaGreen As Color
        Public Shared SeaShell As Color
        Public Shared Sienna As Color
        Public Shared Silver As Color
        Public Shared SkyBlue As Color
        Public Shared SlateBlue As Color
        Public Shared SlateGray As Color
        Public Shared Snow As Color
        Public Shared SpringGreen As Color
        Public Shared SteelBlue As Color
        Public Shared Tan As Color
        Public Shared Teal As Color
        Public Shared Thistle As Color
        Public Shared Tomato As Color
        ''' <summary>
        ''' Filled from KnownColor.Transparent, so its alpha component is zero.
        ''' </summary>
        Public Shared Transparent As Color
        Public Shared Turquoise As Color
        Public Shared Violet As Color
        Public Shared Wheat As Color
        Public Shared White As Color
        Public Shared WhiteSmoke As Color
        Public Shared Window As Color
        Public Shared WindowFrame As Color
        Public Shared WindowText As Color
        Public Shared Yellow As Color
        Public Shared YellowGreen As Color

        ''' <summary>
        ''' Runs once, on the first access to any Colors field, separately from the PluginApp shared
        ''' constructor. The first read of any field therefore already sees the filled value.
        ''' </summary>
        Shared Sub New()
            ' Color.FromKnownColor keeps the KnownColor identity, so each field reports
            ' IsKnownColor as True and its Name equals the field name. For example,
            ' ActiveBorder.Name is ActiveBorder.
            ActiveBorder = System.Drawing.Color.FromKnownColor(KnownColor.ActiveBorder)
            ActiveCaption = System.Drawing.Color.FromKnownColor(KnownColor.ActiveCaption)
            ActiveCaptionText = System.Drawing.Color.FromKnownColor(KnownColor.ActiveCaptionText)
            AliceBlue = System.Drawing.Color.FromKnownColor(KnownColor.AliceBlue)
            AntiqueWhite = System.Drawing.Color.FromKnownColor(KnownColor.AntiqueWhite)
            AppWorkspace = System.Drawing.Color.FromKnownColor(KnownColor.AppWorkspace)
            Aqua = System.Drawing.Color.FromKnownColor(KnownColor.Aqua)
            Aquamarine = System.Drawing.Color.FromKnownColor(KnownColor.Aquamarine)
            Azure = System.Drawing.Color.FromKnownColor(KnownColor.Azure)
            Beige = System.Drawing.Color.FromKnownColor(KnownColor.Beige)
            Bisque = System.Drawing.Color.FromKnownColor(KnownColor.Bisque)
            Black = System.Drawing.Color.FromKnownColor(KnownColor.Black)
            BlanchedAlmond = System.Drawing.Color.FromKnownColor(KnownColor.BlanchedAlmond)
            Blue = System.Drawing.Color.FromKnownColor(KnownColor.Blue)
            BlueViolet = System.Drawing.Color.FromKnownColor(KnownColor.BlueViolet)
            Brown = System.Drawing.Color.FromKnownColor(KnownColor.Brown)
            BurlyWood = System.Drawing.Color.FromKnownColor(KnownColor.BurlyWood)
            ' ButtonFace, ButtonHighlight and ButtonShadow are system colours, so their
            ' IsSystemColor is True, unlike named colours such as Brown above.
            ButtonFace = System.Drawing.Color.FromKnownColor(KnownColor.ButtonFace)
            ButtonHighlight = System.Drawing.Color.FromKnownColor(KnownColor.ButtonHighlight)
            ButtonShadow = System.Drawing.Color.FromKnownColor(KnownColor.ButtonShadow)
            CadetBlue = System.Drawing.Color.FromKnownColor(KnownColor.CadetBlue)
            Chartreuse = System.Drawing.Color.FromKnownColor(KnownColor.Chartreuse)
            Chocolate = System.Drawing.Color.FromKnownColor(KnownColor.Chocolate)
            Control = System.Drawing.Color.FromKnownColor(KnownColor.Control)
            ControlDark = System.Drawing.Color.FromKnownColor(KnownColor.ControlDark)
            ControlDarkDark = System.Drawing.Color.FromKnownColor(KnownColor.ControlDarkDark)
            ControlLight = System.Drawing.Color.FromKnownColor(KnownColor.ControlLight)
            ControlLightLight = System.Drawing.Color.FromKnownColor(KnownColor.ControlLightLight)
            ControlText = System.Drawing.Color.FromKnownColor(KnownColor.ControlText)
            Coral = System.Drawing.Color.FromKnownColor(KnownColor.Coral)
            CornflowerBlue = System.Drawing.Color.FromKnownColor(KnownColor.CornflowerBlue)
            Cornsilk = System.Drawing.Color.FromKnownColor(KnownColor.Cornsilk)
            Crimson = System.Drawing.Color.FromKnownColor(KnownColor.Crimson)
            Cyan = System.Drawing.Color.FromKnownColor(KnownColor.Cyan)
            DarkBlue = System.Drawing.Color.FromKnownColor(KnownColor.DarkBlue)
            DarkCyan = System.Drawing.Color.FromKnownColor(KnownColor.DarkCyan)
            DarkGoldenrod = System.Drawing.Color.FromKnownColor(KnownColor.DarkGoldenrod)
            DarkGray = System.Drawing.Color.FromKnownColor(KnownColor.DarkGray)
            DarkGreen = System.Drawing.Color.FromKnownColor(KnownColor.DarkGreen)
            DarkKhaki = System.Drawing.Color.FromKnownColor(KnownColor.DarkKhaki)
            DarkMagenta = System.Drawing.Color.FromKnownColor(KnownColor.DarkMagenta)
            DarkOliveGreen = System.Drawing.Color.FromKnownColor(KnownColor.DarkOliveGreen)
            DarkOrange = System.Drawing.Color.FromKnownColor(KnownColor.DarkOrange)
            DarkOrchid = System.Drawing.Color.FromKnownColor(KnownColor.DarkOrchid)
            DarkRed = System.Drawing.Color.FromKnownColor(KnownColor.DarkRed)
            DarkSalmon = System.Drawing.Color.FromKnownColor(KnownColor.DarkSalmon)
            DarkSeaGreen = System.Drawing.Color.FromKnownColor(KnownColor.DarkSeaGreen)
            DarkSlateBlue = System.Drawing.Color.FromKnownColor(KnownColor.DarkSlateBlue)
            DarkSlateGray = System.Drawing.Color.FromKnownColor(KnownColor.DarkSlateGray)
            DarkTurquoise = System.Drawing.Color.FromKnownColor(KnownColor.DarkTurquoise)
            DarkViolet = System.Drawing.Color.FromKnownColor(KnownColor.DarkViolet)
            DeepPink = System.Drawing.Color.FromKnownColor(KnownColor.DeepPink)
            DeepSkyBlue = System.Drawing.Color.FromKnownColor(KnownColor.DeepSkyBlue)
            Desktop = System.Drawing.Color.FromKnownColor(KnownColor.Desktop)
            DimGray = System.Drawing.Color.FromKnownColor(KnownColor.DimGray)
            DodgerBlue = System.Drawing.Color.FromKnownColor(KnownColor.DodgerBlue)
            Firebrick = System.Drawing.Color.FromKnownColor(KnownColor.Firebrick)
            FloralWhite = System.Drawing.Color.FromKnownColor(KnownColor.FloralWhite)
            ForestGreen = System.Drawing.Color.FromKnownColor(KnownColor.ForestGreen)
            Fuchsia = System.Drawing.Color.FromKnownColor(KnownColor.Fuchsia)
            Gainsboro = System.Drawing.Color.FromKnownColor(KnownColor.Gainsboro)
            GhostWhite = System.Drawing.Color.FromKnownColor(KnownColor.GhostWhite)
            Gold = System.Drawing.Color.FromKnownColor(KnownColor.Gold)
            Goldenrod = System.Drawing.Color.FromKnownColor(KnownColor.Goldenrod)
            GradientActiveCaption = System.Drawing.Color.FromKnownColor(KnownColor.GradientActiveCaption)
            GradientInactiveCaption = System.Drawing.Color.FromKnownColor(KnownColor.GradientInactiveCaption)
            Gray = System.Drawing.Color.FromKnownColor(KnownColor.Gray)
            GrayText = System.Drawing.Color.FromKnownColor(KnownColor.GrayText)
            Green = System.Drawing.Color.FromKnownColor(KnownColor.Green)
            GreenYellow = System.Drawing.Color.FromKnownColor(KnownColor.GreenYellow)
            Highlight = System.Drawing.Color.FromKnownColor(KnownColor.Highlight)
            HighlightText = System.Drawing.Color.FromKnownColor(KnownColor.HighlightText)
            Honeydew = System.Drawing.Color.FromKnownColor(KnownColor.Honeydew)
            HotPink = System.Drawing.Color.FromKnownColor(KnownColor.HotPink)
            HotTrack = System.Drawing.Color.FromKnownColor(KnownColor.HotTrack)
            InactiveBorder = System.Drawing.Color.FromKnownColor(KnownColor.InactiveBorder)
            InactiveCaption = System.Drawing.Color.FromKnownColor(KnownColor.InactiveCaption)
            InactiveCaptionText = System.Drawing.Color.FromKnownColor(KnownColor.InactiveCaptionText)
            IndianRed = System.Drawing.Color.FromKnownColor(KnownColor.IndianRed)
            Indigo = System.Drawing.Color.FromKnownColor(KnownColor.Indigo)
            Info = System.Drawing.Color.FromKnownColor(KnownColor.Info)
            InfoText = System.Drawing.Color.FromKnownColor(KnownColor.InfoText)
            Ivory = System.Drawing.Color.FromKnownColor(KnownColor.Ivory)
            Khaki = System.Drawing.Color.FromKnownColor(KnownColor.Khaki)
            Lavender = System.Drawing.Color.FromKnownColor(KnownColor.Lavender)
            LavenderBlush = System.Drawing.Color.FromKnownColor(KnownColor.LavenderBlush)
            LawnGreen = System.Drawing.Color.FromKnownColor(KnownColor.LawnGreen)
            LemonChiffon = System.Drawing.Color.FromKnownColor(KnownColor.LemonChiffon)
            LightBlue = System.Drawing.Color.FromKnownColor(KnownColor.LightBlue)
            LightCoral = System.Drawing.Color.FromKnownColor(KnownColor.LightCoral)
            LightCyan = System.Drawing.Color.FromKnownColor(KnownColor.LightCyan)
            LightGoldenrodYellow = System.Drawing.Color.FromKnownColor(KnownColor.LightGoldenrodYellow)
            LightGray = System.Drawing.Color.FromKnownColor(KnownColor.LightGray)
            LightGreen = System.Drawing.Color.FromKnownColor(KnownColor.LightGreen)
            LightPink = System.Drawing.Color.FromKnownColor(KnownColor.LightPink)
            LightSalmon = System.Drawing.Color.FromKnownColor(KnownColor.LightSalmon)
            LightSeaGreen = System.Drawing.Color.FromKnownColor(KnownColor.LightSeaGreen)
            LightSkyBlue = System.Drawing.Color.FromKnownColor(KnownColor.LightSkyBlue)
            LightSlateGray = System.Drawing.Color.FromKnownColor(KnownColor.LightSlateGray)
            LightSteelBlue = System.Drawing.Color.FromKnownColor(KnownColor.LightSteelBlue)
            LightYellow = System.Drawing.Color.FromKnownColor(KnownColor.LightYellow)
            Lime = System.Drawing.Color.FromKnownColor(KnownColor.Lime)
            LimeGreen = System.Drawing.Color.FromKnownColor(KnownColor.LimeGreen)
            Linen = System.Drawing.Color.FromKnownColor(KnownColor.Linen)
            Magenta = System.Drawing.Color.FromKnownColor(KnownColor.Magenta)
            Maroon = System.Drawing.Color.FromKnownColor(KnownColor.Maroon)
            MediumAquamarine = System.Drawing.Color.FromKnownColor(KnownColor.MediumAquamarine)
            MediumBlue = System.Drawing.Color.FromKnownColor(KnownColor.MediumBlue)
            MediumOrchid = System.Drawing.Color.FromKnownColor(KnownColor.MediumOrchid)
            MediumPurple = System.Drawing.Color.FromKnownColor(KnownColor.MediumPurple)
            MediumSeaGreen = System.Drawing.Color.FromKnownColor(KnownColor.MediumSeaGreen)
            MediumSlateBlue = System.Drawing.Color.FromKnownColor(KnownColor.MediumSlateBlue)
            MediumSpringGreen = System.Drawing.Color.FromKnownColor(KnownColor.MediumSpringGreen)
            MediumTurquoise = System.Drawing.Color.FromKnownColor(KnownColor.MediumTurquoise)
            MediumVioletRed = System.Drawing.Color.FromKnownColor(KnownColor.MediumVioletRed)
            Menu = System.Drawing.Color.FromKnownColor(KnownColor.Menu)
            MenuBar = System.Drawing.Color.FromKnownColor(KnownColor.MenuBar)
            MenuHighlight = System.Drawing.Color.FromKnownColor(KnownColor.MenuHighlight)
            MenuText = System.Drawing.Color.FromKnownColor(KnownColor.MenuText)
            MidnightBlue = System.Drawing.Color.FromKnownColor(KnownColor.MidnightBlue)
            MintCream = System.Drawing.Color.FromKnownColor(KnownColor.MintCream)
            MistyRose = System.Drawing.Color.FromKnownColor(KnownColor.MistyRose)
            Moccasin = System.Drawing.Color.FromKnownColor(KnownColor.Moccasin)
            NavajoWhite = System.Drawing.Color.FromKnownColor(KnownColor.NavajoWhite)
            Navy = System.Drawing.Color.FromKnownColor(KnownColor.Navy)
            OldLace = System.Drawing.Color.FromKnownColor(KnownColor.OldLace)
            Olive = System.Drawing.Color.FromKnownColor(KnownColor.Olive)
            OliveDrab = System.Drawing.Color.FromKnownColor(KnownColor.OliveDrab)
            Orange = System.Drawing.Color.FromKnownColor(KnownColor.Orange)
            OrangeRed = System.Drawing.Color.FromKnownColor(KnownColor.OrangeRed)
            Orchid = System.Drawing.Color.FromKnownColor(KnownColor.Orchid)
            PaleGoldenrod = System.Drawing.Color.FromKnownColor(KnownColor.PaleGoldenrod)
            PaleGreen = System.Drawing.Color.FromKnownColor(KnownColor.PaleGreen)
            PaleTurquoise = System.Drawing.Color.FromKnownColor(KnownColor.PaleTurquoise)
            PaleVioletRed = System.Drawing.Color.FromKnownColor(KnownColor.PaleVioletRed)
            PapayaWhip = System.Drawing.Color.FromKnownColor(KnownColor.PapayaWhip)
            PeachPuff = System.Drawing.Color.FromKnownColor(KnownColor.PeachPuff)
            Peru = System.Drawing.Color.FromKnownColor(KnownColor.Peru)
            Pink = System.Drawing.Color.FromKnownColor(KnownColor.Pink)
            Plum = System.Drawing.Color.FromKnownColor(KnownColor.Plum)
            PowderBlue = System.Drawing.Color.FromKnownColor(KnownColor.PowderBlue)
            Purple = System.Drawing.Color.FromKnownColor(KnownColor.Purple)
            Red = System.Drawing.Color.FromKnownColor(KnownColor.Red)
            RosyBrown = System.Drawing.Color.FromKnownColor(KnownColor.RosyBrown)
            RoyalBlue = System.Drawing.Color.FromKnownColor(KnownColor.RoyalBlue)
            SaddleBrown = System.Drawing.Color.FromKnownColor(KnownColor.SaddleBrown)
            Salmon = System.Drawing.Color.FromKnownColor(KnownColor.Salmon)
            SandyBrown = System.Drawing.Color.FromKnownColor(KnownColor.SandyBrown)
            ScrollBar = System.Drawing.Color.FromKnownColor(KnownColor.ScrollBar)
            SeaGreen = System.Drawing.Color.FromKnownColor(KnownColor.SeaGreen)
            SeaShell = System.Drawing.Color.FromKnownColor(KnownColor.SeaShell)
            Sienna = System.Drawing.Color.FromKnownColor(KnownColor.Sienna)
            Silver = System.Drawing.Color.FromKnownColor(KnownColor.Silver)
            SkyBlue = System.Drawing.Color.FromKnownColor(KnownColor.SkyBlue)
            SlateBlue = System.Drawing.Color.FromKnownColor(KnownColor.SlateBlue)
            SlateGray = System.Drawing.Color.FromKnownColor(KnownColor.SlateGray)
            Snow = System.Drawing.Color.FromKnownColor(KnownColor.Snow)
            SpringGreen = System.Drawing.Color.FromKnownColor(KnownColor.SpringGreen)
            SteelBlue = System.Drawing.Color.FromKnownColor(KnownColor.SteelBlue)
            Tan = System.Drawing.Color.FromKnownColor(KnownColor.Tan)
            Teal = System.Drawing.Color.FromKnownColor(KnownColor.Teal)
            Thistle = System.Drawing.Color.FromKnownColor(KnownColor.Thistle)
            Tomato = System.Drawing.Color.FromKnownColor(KnownColor.Tomato)
            ' Transparent is filled in the same way as the opaque colours. Only its alpha differs.
            Transparent = System.Drawing.Color.FromKnownColor(KnownColor.Transparent)
            Turquoise = System.Drawing.Color.FromKnownColor(KnownColor.Turquoise)
            Violet = System.Drawing.Color.FromKnownColor(KnownColor.Violet)
            Wheat = System.Drawing.Color.FromKnownColor(KnownColor.Wheat)
            White = System.Drawing.Color.FromKnownColor(KnownColor.White)
            WhiteSmoke = System.Drawing.Color.FromKnownColor(KnownColor.WhiteSmoke)
            Window = System.Drawing.Color.FromKnownColor(KnownColor.Window)
            WindowFrame = System.Drawing.Color.FromKnownColor(KnownColor.WindowFrame)
            WindowText = System.Drawing.Color.FromKnownColor(KnownColor.WindowText)
            Yellow = System.Drawing.Color.FromKnownColor(KnownColor.Yellow)
            ' This is the last assignment. Each field is set on its own, so the order of these
            ' lines does not change any result.
            YellowGreen = System.Drawing.Color.FromKnownColor(KnownColor.YellowGreen)
        End Sub

    End Class

End Class
