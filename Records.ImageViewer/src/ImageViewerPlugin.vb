' Defines the image viewer as a plugin of the host library and builds its default settings tree.
' When the plugin loads, it stores itself and its Config in shared fields of Common. CreateConfig
' first fills Common's shared lists, then reads those lists as the choices for list-type settings
' and key bindings. It creates four top-level categories: basic behaviour, design, Exif display
' and key bindings. Each key binding is keyed by modifier name and holds a command name.
Imports Records.RecordsLib
Imports Records.RecordsLib.PluginApp

Public Class ImageViewerPlugin
	Inherits Plugin

	''' <summary>
	''' Stores this instance and its Config in Common's shared fields so they can be reached without
	''' a reference to the plugin.
	''' </summary>
	Private Sub ImageViewerPlugin_Load() Handles MyBase.Load
		Common.MyPlugin = Me
		Common.MyConfig = Me.Config
	End Sub

	Private Sub ImageViewerPlugin_LoadConfig() Handles MyBase.LoadConfig

	End Sub

	Private Sub ImageViewerPlugin_UnLoad() Handles MyBase.Unload

	End Sub

	''' <summary>
	''' Builds the defaults in a fixed order: shared lists first, then settings that read them, then
	''' key bindings.
	''' </summary>
	Public Overrides Function CreateConfig() As Config
		' These calls must run before any Common list is read below, such as MyViewAlgorith,
		' MyViewModeList, MyExifPosition and MyCommandList.
		Common.InitializeCommandList()
		Common.InitializeViewModeList()
		Common.InitializeOther()

		Dim config As Config = New Config()

		'--- 基本	
		With config.AddCategory("Common", "基本", "基本的な設定")
			.Add("ClickToNext", "左/右クリックで次/前画像", True)
			.Add("DoubleClickToExit", "ダブルクリックで終了", True)
			' List setting with default "High"; its allowed values come from
			' Common.MyViewAlgorith.
			.Add("ViewAlgorithm", "拡大表示アルゴリズム", "High", ConfigTypes.List).DefaultValues = Common.MyViewAlgorith
			' Percentage step for zooming, defaulting to 10 and limited to 1 through 50.
			With .Add("ZoomValue", "ズーム使用時の増減値(%)", 10)
				.Min = 1
				.Max = 50
			End With

		End With

		'--- デザイン
		With config.AddCategory("View", "デザイン", "デザインに関する設定")
			' Default display mode "Stretch", chosen from Common.MyViewModeList.
			.Add("StretchMode", "表示方法", "Stretch", ConfigTypes.List).DefaultValues = Common.MyViewModeList
			With .AddCategory("Fonts", "フォント", "フォントの設定")
				.Add("Text", "テキスト", "ＭＳ ゴシック,9", ConfigTypes.Font)
			End With
			With .AddCategory("Colors", "色", "色の設定")
				' Colors are given as named colors: white text with a black shadow on a black
				' background.
				.Add("Text", "テキスト", "White", ConfigTypes.Color)
				.Add("TextShadow", "テキストの影", "Black", ConfigTypes.Color)
				.Add("Background", "背景色", "Black", ConfigTypes.Color)
			End With
		End With
		'--- Exif
		With config.AddCategory("Exif", "Exif関連", "Exif情報に関する設定")
			.Add("View", "Exif情報を表示する", True)
			' Corner where Exif text is drawn, default "LeftTop", chosen from
			' Common.MyExifPosition.
			.Add("Position", "表示位置", "LeftTop", ConfigTypes.List).DefaultValues = Common.MyExifPosition

			' Horizontal and vertical margins share the same limits: default 16, range 0 through
			' 64.
			With .Add("MarginX", "表示位置マージンX", 16)

				.Min = 0
				.Max = 64
			End With
			With .Add("MarginY", "表示位置マージンY", 16)

				.Min = 0
				.Max = 64
			End With

			' One on/off switch per Exif field; only Make, Model and DateTime are shown by
			' default.
			With .AddCategory("Switch", "Exif情報表示", "表示するExif情報を指定")
				.Add("ImageDescription", "説明", False)
				.Add("Make", "製造元", True)
				.Add("Model", "モデル", True)
				.Add("XResolution", "分解能(W)", False)
				.Add("YResolution", "分解能(H)", False)
				.Add("Software", "ソフトウェア", False)
				.Add("DateTime", "撮影日時", True)
				.Add("WhitePoint", "白点色度", False)
				.Add("PrimaryChromaticities", "原色色度", False)
				.Add("YCbCrCoefficients", "YCbCr変換係数", False)
				.Add("YCbCrPositioning", "YCbCrサンプルポイント", False)
				.Add("ReferenceBlackWhite", "黒点・白点値", False)
				.Add("Copyright", "著作", False)
				.Add("ExposureTime", "露光時間", False)
				.Add("FNumber", "F値", False)
				.Add("ExposureProgram", "露光プログラム", False)
				.Add("ISOSpeedRatings", "ISO感度", False)
				.Add("DateTimeOriginal", "オリジナル撮影日時", False)
				.Add("DateTimeDigitized", "デジタル化日時", False)
				.Add("CompressedBitsPerPixel", "圧縮率", False)
				.Add("ShutterSpeedValue", "シャッター速度", False)
				.Add("ApertureValue", "絞り値", False)
				.Add("BrightnessValue", "明るさ", False)
				.Add("ExposureBiasValue", "露光補正量", False)
				.Add("MaxApertureValue", "開放F値", False)
				.Add("SubjectDistance", "距離", False)
				.Add("MeteringMode", "測光モード", False)
				.Add("LightSource", "光源", False)
				.Add("Flash", "フラッシュ使用", False)
				.Add("FocalLength", "焦点距離", False)
				.Add("ColorSpace", "色空間", False)
				.Add("ExifImageWidth", "画像サイズ(W)", False)
				.Add("ExifImageHeight", "画像サイズ(H)", False)
				.Add("ExposureIndex", "CCD感度", False)
				.Add("SensingMethod", "イメージセンサー", False)
			End With
		End With

		'キーバインド
		Dim keyBinds As Config = config.AddCategory("KeyBinds", "キー設定", "キー毎のコマンドの割り当て")
		With keyBinds
			' Marks the category as a list that accepts extra entries, so bindings can be added
			' beyond the defaults below.
			.List = True
			.AllowAdd = True

			' AddKeyBind returns an entry whose Item is keyed by modifier ("Normal", "Shift",
			' "Alt", "Control"). Here Enter exits and Alt+Enter switches to full screen.
			With Utils.AddKeyBind(keyBinds, "Enter", Common.MyCommandList)
				.Item("Normal").Value = "ExitViewer"
				.Item("Alt").Value = "FullScreen"
			End With

			' Space moves to the next image; Shift+Space moves back.
			With Utils.AddKeyBind(keyBinds, "Space", Common.MyCommandList)
				.Item("Normal").Value = "ImageNext"
				.Item("Shift").Value = "ImagePrevious"
			End With


			With Utils.AddKeyBind(keyBinds, "A", Common.MyCommandList)
				.Item("Control").Value = "IEMask"
			End With
			With Utils.AddKeyBind(keyBinds, "C", Common.MyCommandList)
				.Item("Control").Value = "ImageCopy"
			End With
			With Utils.AddKeyBind(keyBinds, "E", Common.MyCommandList)
				.Item("Normal").Value = "Edit"
			End With
			With Utils.AddKeyBind(keyBinds, "F", Common.MyCommandList)
				.Item("Normal").Value = "ViewExif"
			End With
			With Utils.AddKeyBind(keyBinds, "L", Common.MyCommandList)
				.Item("Normal").Value = "ImageLeftFlip"
			End With
			With Utils.AddKeyBind(keyBinds, "M", Common.MyCommandList)
				.Item("Normal").Value = "IEMask2"
				.Item("Shift").Value = "IEMask3"
			End With
			' Several keys may share one command: Enter, Q and Esc all map to ExitViewer.
			With Utils.AddKeyBind(keyBinds, "Q", Common.MyCommandList)
				.Item("Normal").Value = "ExitViewer"
			End With
			With Utils.AddKeyBind(keyBinds, "R", Common.MyCommandList)
				.Item("Normal").Value = "ImageRightFlip"
			End With
			With Utils.AddKeyBind(keyBinds, "V", Common.MyCommandList)
				.Item("Normal").Value = "ImageVerticalFlip"
			End With
			With Utils.AddKeyBind(keyBinds, "H", Common.MyCommandList)
				.Item("Normal").Value = "ImageHorizonFlip"
			End With
			' Up and Down navigate normally; with Shift they brighten or darken the image instead.
			With Utils.AddKeyBind(keyBinds, "Up", Common.MyCommandList)
				.Item("Normal").Value = "ImageUpOrPrevious"
				.Item("Shift").Value = "ImageLight"
			End With
			With Utils.AddKeyBind(keyBinds, "Down", Common.MyCommandList)
				.Item("Normal").Value = "ImageDownOrNext"
				.Item("Shift").Value = "ImageDark"
			End With
			With Utils.AddKeyBind(keyBinds, "Left", Common.MyCommandList)
				.Item("Normal").Value = "ImageLeftOrPrevious"
			End With
			With Utils.AddKeyBind(keyBinds, "Right", Common.MyCommandList)
				.Item("Normal").Value = "ImageRightOrNext"
			End With
			With Utils.AddKeyBind(keyBinds, "Home", Common.MyCommandList)
				.Item("Normal").Value = "Reload"
			End With
			With Utils.AddKeyBind(keyBinds, "PageUp", Common.MyCommandList)
				.Item("Normal").Value = "ImageZoomIn"
			End With
			With Utils.AddKeyBind(keyBinds, "PageDown", Common.MyCommandList)
				.Item("Normal").Value = "ImageZoomOut"
			End With
			With Utils.AddKeyBind(keyBinds, "Esc", Common.MyCommandList)
				.Item("Normal").Value = "ExitViewer"
			End With
			' The number-row keys D1 through D6 each select one stretch mode command.
			With Utils.AddKeyBind(keyBinds, "D1", Common.MyCommandList)
				.Item("Normal").Value = "NonStretch"
			End With
			With Utils.AddKeyBind(keyBinds, "D2", Common.MyCommandList)
				.Item("Normal").Value = "Stretch"
			End With
			With Utils.AddKeyBind(keyBinds, "D3", Common.MyCommandList)
				.Item("Normal").Value = "StretchWidth"
			End With
			With Utils.AddKeyBind(keyBinds, "D4", Common.MyCommandList)
				.Item("Normal").Value = "StretchHeight"
			End With
			With Utils.AddKeyBind(keyBinds, "D5", Common.MyCommandList)
				.Item("Normal").Value = "StretchLookLarge"
			End With
			With Utils.AddKeyBind(keyBinds, "D6", Common.MyCommandList)
				.Item("Normal").Value = "StretchFull"
			End With
			' F1 has only a Shift binding, which opens the configuration dialog.
			With Utils.AddKeyBind(keyBinds, "F1", Common.MyCommandList)
				.Item("Shift").Value = "ConfigDialog"
			End With
			' F5 repeats the Reload command already bound to Home.
			With Utils.AddKeyBind(keyBinds, "F5", Common.MyCommandList)
				.Item("Normal").Value = "Reload"
			End With
		End With
		' The caller receives the whole tree with every default already set.
		Return config
	End Function

End Class
