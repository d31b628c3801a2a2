' Loads launcher settings from the registry into the form's controls, copies them into
' AppContext.Services and AppContext.Launch, and then starts either the services or a chosen game
' program. frmMain_Load runs InitializeControls, LoadSettings and ApplySettings in that order.
' Closing the form calls SaveSettings and then AppContext.Shutdown. FillApplications builds
' CbApplication's items and the ProcessRole array in its Tag together, so a combo index picks a
' role. The path labels are the shared state: the browse and clear buttons edit them, and
' ApplySettings splits them into Folders and FileNames, which LaunchApplication joins again to
' start a program.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class frmMain

	''' <summary>
	''' LoadSettings fills these from clamped registry reads, ApplySettings passes them on to the
	''' services, and SaveSettings writes them back.
	''' </summary>
	Public Structure AppSettings

		''' <summary>
		''' Clamped to 40..1000 on load with a default of 100; ServiceTimeout is clamped the same
		''' way to 3000..60000 with a default of 30000.
		''' </summary>
		Public SocketTimeout As Integer
		Public ServiceTimeout As Integer
		Public ExtraArguments As String
		''' <summary>
		''' MaxPlayers becomes Guard.PlayerLimit, clamped to 25..100; HeartbeatInterval becomes
		''' Guard.HoldMilliseconds, clamped to 2000..3600000.
		''' </summary>
		Public MaxPlayers As Integer
		Public HeartbeatInterval As Integer
		''' <summary>
		''' Only unsigned decimal text is accepted for this value, which is then clamped to
		''' 480..3600 with 600 as the default.
		''' </summary>
		Public ServerExpirySeconds As Double
		''' <summary>
		''' Six slots. Slot 0 stays Nothing, and slots 1 to 5 are loaded with a 64-character cap and
		''' used as display names in CbApplication; the slot at ProcessRole.services becomes the
		''' first item.
		''' </summary>
		Public ExecutablePaths() As String

	End Structure

	''' <summary>
	''' FillApplications and AddApplication read ExecutablePaths, so LoadSettings must fill it
	''' before the application list is built.
	''' </summary>
	Private currentSettings As AppSettings

	Public Sub New()
		' This call is required by the designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call, if needed.
	End Sub

	Private Sub InitializeControls()

		' screen dimensions
		Dim displaySize As Size = Screen.PrimaryScreen.Bounds.Size

		' The one-element array is the list separator for Split and is also placed after the
		' screen size to join it to the fixed list, so the screen's own size becomes the first
		' entry.
		Dim resolutions() As String = New String() {EncodedStrings.LoadString(-503799310)}
		Dim resolutionList As String = CStr(displaySize.Width) & EncodedStrings.LoadString(-503796728) & CStr(displaySize.Height) & resolutions(0) & EncodedStrings.LoadString(-503797170)

		resolutions = resolutionList.Split(resolutions, StringSplitOptions.None)

		' Keyed by the text before the first size separator, which is the width. The first entry
		' for each width wins, so the current screen size beats a listed size of the same width.
		' Keys sort as strings, not numbers, so a width of 1024 sorts before 800.
		Dim resolutionsFiltered As New SortedDictionary(Of String, String)
		For d As Integer = 0 To UBound(resolutions)
			Dim resIndex As Integer = resolutions(d).IndexOf(EncodedStrings.LoadString(-503796728), StringComparison.Ordinal)
			' Every entry must contain the size separator; otherwise IndexOf returns -1 and
			' Substring throws.
			Dim resKey As String = resolutions(d).Substring(0, resIndex)
			If Not resolutionsFiltered.ContainsKey(resKey) Then
				resolutionsFiltered.Add(resKey, resolutions(d))
			End If
		Next

		For Each entry As KeyValuePair(Of String, String) In resolutionsFiltered
			CbResolution.Items.Add(entry.Value)
		Next

		' The file dialog starts in the program folder; BttnPath_Click later moves it to the
		' folder of the last chosen file.
		DlgFile.InitialDirectory = Application.StartupPath

		' let's handle all these button clicks by one function (setting path's)
		AddHandler BttnPathClient1.Click, AddressOf BttnPath_Click
		' Each of these buttons finds its label from its own name, so adding a button needs a
		' matching label name rather than a new handler.
		AddHandler BttnPathClientEaw.Click, AddressOf BttnPath_Click
		AddHandler BttnPathClientOp.Click, AddressOf BttnPath_Click
		AddHandler BttnPathClient3.Click, AddressOf BttnPath_Click
		AddHandler BttnPathServerEaw.Click, AddressOf BttnPath_Click
		AddHandler BttnPathServerOp.Click, AddressOf BttnPath_Click
		AddHandler BttnPathServer3.Click, AddressOf BttnPath_Click

		' also this handling (paths clear)
		AddHandler BttnClearPathClient1.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathClientEaw.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathClientOp.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathClient3.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathServerEaw.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathServerOp.Click, AddressOf BttnClearPath_Click
		AddHandler BttnClearPathServer3.Click, AddressOf BttnClearPath_Click

	End Sub

	''' <summary>
	''' Every ReadSetting overload replaces missing, unparsable, overlong or out-of-range values, so
	''' controls never receive raw stored text. The path labels must be filled before
	''' FillApplications, which reads them. FillApplications must run before SelectApplication,
	''' which reads the role array it stores in CbApplication.Tag.
	''' </summary>
	Private Sub LoadSettings()

		Dim stringValue As String = ReadSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796847), EncodedStrings.LoadString(-503796824), 15)
		' FillLocalIps adds the fixed fallback address, which is also this setting's default.
		' SelectLocalIp needs that entry for its search to finish.
		FillLocalIps()
		SelectLocalIp(stringValue)

		currentSettings.SocketTimeout = ReadSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796808), 40, 100, 1000)
		currentSettings.ServiceTimeout = ReadSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796809), 3000, 30000, 60000)

		' messages of the day
		TxtMotdSys.Text = ReadSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796770), EncodedStrings.LoadString(-503792027), EncodedStrings.LoadString(-503796755), 512)
		TxtMotdEaw.Text = ReadSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796965), EncodedStrings.LoadString(-503792027), EncodedStrings.LoadString(-503796951), 512)
		TxtMotdOp.Text = ReadSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796900), EncodedStrings.LoadString(-503792027), EncodedStrings.LoadString(-503796885), 512)
		TxtMotd3.Text = ReadSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503797601), EncodedStrings.LoadString(-503792027), EncodedStrings.LoadString(-503797592), 512)

		currentSettings.ExtraArguments = ReadSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503797567), EncodedStrings.LoadString(-503797547), 23)
		currentSettings.MaxPlayers = ReadSetting(EncodedStrings.LoadString(-503797533), EncodedStrings.LoadString(-503797520), 25, 30, 100)
		currentSettings.HeartbeatInterval = ReadSetting(EncodedStrings.LoadString(-503797533), EncodedStrings.LoadString(-503797759), 2000, 3000, 3600000)
		currentSettings.ServerExpirySeconds = ReadSetting(EncodedStrings.LoadString(-503797729), EncodedStrings.LoadString(-503797715), 480.0, 600.0, 3600.0)

		' services
		Dim number As Integer = ReadSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503797699), 0, 15, 15)
		ChkDirectory.Checked = (number And ServiceFlags.Directory) <> 0
		ChkGamespy.Checked = (number And ServiceFlags.Gamespy) <> 0
		ChkHttp.Checked = (number And ServiceFlags.Http) <> 0
		ChkIrc.Checked = (number And ServiceFlags.Irc) <> 0

		' The host text boxes default to the same fixed address as the local IP and are capped at
		' 15 characters.
		TxtDirectory.Text = ReadSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797665), EncodedStrings.LoadString(-503796824), 15)
		TxtGamespy.Text = ReadSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797729), EncodedStrings.LoadString(-503796824), 15)
		TxtHttp.Text = ReadSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797649), EncodedStrings.LoadString(-503796824), 15)
		TxtIrc.Text = ReadSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797639), EncodedStrings.LoadString(-503796824), 15)

		' paths
		LblPathClient1.Text = ReadPathSetting(EncodedStrings.LoadString(-503797642))
		LblPathClientEaw.Text = ReadPathSetting(EncodedStrings.LoadString(-503797372))
		LblPathClientOp.Text = ReadPathSetting(EncodedStrings.LoadString(-503797353))
		LblPathClient3.Text = ReadPathSetting(EncodedStrings.LoadString(-503797337))
		LblPathServerEaw.Text = ReadPathSetting(EncodedStrings.LoadString(-503797323))
		LblPathServerOp.Text = ReadPathSetting(EncodedStrings.LoadString(-503797308))
		LblPathServer3.Text = ReadPathSetting(EncodedStrings.LoadString(-503797292))

		' options
		' The resolution text is capped at 9 characters. ApplySettings falls back to the same
		' default if the text does not parse as two numbers.
		CbResolution.Text = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797500), EncodedStrings.LoadString(-503797278), 9)
		ChkSoftware.Checked = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797481), False)
		ChkWindowed.Checked = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797468), False)
		ChkBackdrop.Checked = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797451), True)
		ChkFps.Checked = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797438), False)
		ChkSpacedust.Checked = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797412), True)

		' Volumes are clamped to 0..100 before they reach the track bars.
		TrbMaster.Value = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797396), 0, 50, 100)
		TrbMusic.Value = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797381), 0, 25, 100)
		TrbVoice.Value = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797385), 0, 100, 100)

		' custom programs
		currentSettings.ExecutablePaths = New String() {Nothing, ReadSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503802220), EncodedStrings.LoadString(-503802207), 64), ReadSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503796965), EncodedStrings.LoadString(-503802179), 64), ReadSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503796900), EncodedStrings.LoadString(-503802163), 64), ReadSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503797601), EncodedStrings.LoadString(-503802150), 64), ReadSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503802154), EncodedStrings.LoadString(-503802137), 64)}

		' finally restore selected application
		number = ReadSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797699), ProcessRole.client1, ProcessRole.services, ProcessRole.server3)
		FillApplications()
		SelectApplication(number)

	End Sub

	''' <summary>
	''' Reads a string value from its registry location, ensuring the read value has an acceptable length.
	''' </summary>
	''' <param name="section">The section.</param>
	''' <param name="key">The key.</param>
	''' <param name="defaultValue">The default value.</param>
	''' <param name="defaultValueOnInvalid">The default value on invalid.</param>
	''' <param name="maxLength">The maximum character length.</param>
	''' <returns></returns>
	Private Function ReadSetting(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal defaultValueOnInvalid As String, ByVal maxLength As Integer) As String

		' GetSetting returns defaultValueOnInvalid when the key is absent. An empty stored string
		' becomes defaultValue, and anything longer than maxLength becomes defaultValueOnInvalid.
		' Through the four-argument overload both defaults are equal, so a 20-character local IP
		' with maxLength 15 falls back to the fixed address.
		Dim result As String = GetSetting(AppContext.ApplicationName, section, key, defaultValueOnInvalid)
		If result.Length = 0 Then
			result = defaultValue
		ElseIf result.Length > maxLength Then
			result = defaultValueOnInvalid
		End If

		Return result

	End Function

	''' <summary>
	''' Reads a string value from its registry location, ensuring the read value has an acceptable length.
	''' </summary>
	''' <param name="section">The section.</param>
	''' <param name="key">The key.</param>
	''' <param name="defaultValue">The default value.</param>
	''' <param name="maxLength">The maximum character length.</param>
	''' <returns></returns>
	Private Function ReadSetting(ByVal section As String, ByVal key As String, ByVal defaultValue As String, ByVal maxLength As Integer) As String
		' Used where an absent, empty or overlong value should all give the same result.
		Return ReadSetting(section, key, defaultValue, defaultValue, maxLength)
	End Function

	''' <summary>
	''' Reads a bool value from its registry location.
	''' </summary>
	Private Function ReadSetting(ByVal section As String, ByVal key As String, ByVal defaultValue As Boolean) As Boolean

		Dim result As Boolean

		Dim stored As String
		' The default is turned into its marker string so that an absent key reads back as
		' defaultValue.
		If (defaultValue) Then
			stored = EncodedStrings.LoadString(-503802368)
		Else
			stored = EncodedStrings.LoadString(-503802344)
		End If

		stored = GetSetting(AppContext.ApplicationName, section, key, stored)
		' The comparison is ordinal, so only the exact true or false marker is accepted; any other
		' text, including a case variant, gives defaultValue. The Boolean WriteSetting writes
		' these same markers, so values round-trip.
		If stored.Equals(EncodedStrings.LoadString(-503802368), StringComparison.Ordinal) Then
			result = True
		ElseIf stored.Equals(EncodedStrings.LoadString(-503802344), StringComparison.Ordinal) Then
			result = False
		Else
			result = defaultValue
		End If

		Return result

	End Function

	''' <summary>
	''' Reads an int value from its registry location, ensuring the read value lies inside acceptable bounds.
	''' </summary>
	''' <param name="section">The section.</param>
	''' <param name="key">The key.</param>
	''' <param name="minimumValue">The minimum value.</param>
	''' <param name="defaultValue">The default value.</param>
	''' <param name="maximumValue">The maximum value.</param>
	Private Function ReadSetting(ByVal section As String, ByVal key As String, ByVal minimumValue As Integer, ByVal defaultValue As Integer, ByVal maximumValue As Integer) As Integer

		Dim result As Integer

		' The default is passed as invariant text so that an absent key parses back to it.
		Dim stored As String = GetSetting(AppContext.ApplicationName, section, key, defaultValue.ToString(Globalization.CultureInfo.InvariantCulture))
		' NumberStyles.None allows digits only, with no sign, spaces or group separators. A stored
		' "-5" or " 30" fails and gives the default, while "250" for MaxPlayers parses and is
		' clamped to 100.
		If Integer.TryParse(stored, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, result) Then
			If result < minimumValue Then
				result = minimumValue
			ElseIf result > maximumValue Then
				result = maximumValue
			End If
		Else
			result = defaultValue
		End If

		Return result

	End Function

	''' <summary>
	''' Reads a double value from its registry location, ensuring the read value lies inside acceptable bounds.
	''' </summary>
	''' <param name="section">The section.</param>
	''' <param name="key">The key.</param>
	''' <param name="minimumValue">The minimum value.</param>
	''' <param name="defaultValue">The default value.</param>
	''' <param name="maximumValue">The maximum value.</param>
	Private Function ReadSetting(ByVal section As String, ByVal key As String, ByVal minimumValue As Double, ByVal defaultValue As Double, ByVal maximumValue As Double) As Double

		Dim result As Double

		Dim stored As String = GetSetting(AppContext.ApplicationName, section, key, defaultValue.ToString(Globalization.CultureInfo.InvariantCulture))
		' AllowDecimalPoint permits digits with a decimal point but no sign or exponent. A stored
		' "7200" for expiry is clamped to 3600, while "6e2" fails and gives 600.
		If Double.TryParse(stored, Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, result) Then
			If result < minimumValue Then
				result = minimumValue
			ElseIf result > maximumValue Then
				result = maximumValue
			End If
		Else
			result = defaultValue
		End If

		Return result

	End Function

	''' <summary>
	''' Reads a file path settings, ensuring the read value points to an actually existent file.
	''' </summary>
	Private Function ReadPathSetting(ByVal key As String) As String

		' Both defaults are empty, so an absent, empty or overlong (over 256 characters) value
		' gives an empty path. File.Exists is false for an empty string, so the result stays
		' empty.
		Dim result As String = ReadSetting(EncodedStrings.LoadString(-503802352), key, String.Empty, String.Empty, 256)
		If Not File.Exists(result) Then
			result = String.Empty
		End If

		Return result

	End Function

	''' <summary>
	''' Retrieves local ipv4 addresses and adds them to the combo box.
	''' </summary>
	Private Sub FillLocalIps()

		' Only IPv4 addresses of this host are listed, in the order DNS returns them.
		Dim hostName As String = Dns.GetHostName()
		Dim hostEntry As IPHostEntry = Dns.GetHostEntry(hostName)
		Dim addresses As IPAddress() = hostEntry.AddressList

		Dim hasLoopback As Boolean
		Dim items As ComboBox.ObjectCollection = CbLocalIp.Items
		' Clearing first lets BttnLocalIp_Click call this again without duplicating entries.
		items.Clear()
		Dim lastIndex As Integer = UBound(addresses)
		For i As Integer = 0 To lastIndex
			If addresses(i).AddressFamily = AddressFamily.InterNetwork Then
				Dim address As String = addresses(i).ToString()
				items.Add(address)
				If address.Equals(EncodedStrings.LoadString(-503796824), StringComparison.Ordinal) Then
					hasLoopback = True
				End If
			End If
		Next

		' Afterward the fixed fallback address is listed at least once, which SelectLocalIp relies
		' on to leave its loop.
		If Not hasLoopback Then
			items.Add(EncodedStrings.LoadString(-503796824))
		End If

	End Sub

	''' <summary>
	''' Selects the stored address if it is still listed; otherwise a second pass looks for the
	''' fixed fallback address. The loop ends only when an item matches, so FillLocalIps must run
	''' first.
	''' </summary>
	Private Sub SelectLocalIp(ByVal localIp As String)

		Dim combo As ComboBox = CbLocalIp
		Dim index As Integer = -1
		' select default local ip address
		Do
			Dim lastIndex As Integer = combo.Items.Count - 1
			For i As Integer = 0 To lastIndex
				' The cast holds because FillLocalIps adds only strings.
				Dim item As String = DirectCast(combo.Items.Item(i), String)
				If item.Equals(localIp, StringComparison.Ordinal) Then
					index = i
					Exit For
				End If
			Next i
			' if not found local address try loopback address
			If index = -1 Then
				localIp = EncodedStrings.LoadString(-503796824)
			Else
				Exit Do
			End If
		Loop

		combo.SelectedIndex = index

	End Sub

	''' <summary>
	''' Rebuilds the list so that item i and entry i of the Tag role array describe the same
	''' program. Services comes first, then each client or server whose path label points to an
	''' existing file, in a fixed order. SelectApplication and GetSelectedRole both rely on this
	''' pairing.
	''' </summary>
	Private Sub FillApplications()

		Dim roles As New List(Of ProcessRole)
		roles.Add(ProcessRole.services)

		Dim items As ComboBox.ObjectCollection = CbApplication.Items
		items.Clear()

		' The services entry has no file check, so it is always item 0 and the fallback selection.
		items.Add(currentSettings.ExecutablePaths(ProcessRole.services))

		' client and server exist?
		AddApplication(roles, ProcessRole.client1, LblPathClient1)
		AddApplication(roles, ProcessRole.client2Eaw, LblPathClientEaw)
		AddApplication(roles, ProcessRole.server2Eaw, LblPathServerEaw)
		AddApplication(roles, ProcessRole.client2Op, LblPathClientOp)
		AddApplication(roles, ProcessRole.server2Op, LblPathServerOp)
		AddApplication(roles, ProcessRole.client3, LblPathClient3)
		AddApplication(roles, ProcessRole.server3, LblPathServer3)

		CbApplication.Tag = roles.ToArray()

	End Sub

	''' <summary>
	''' Adds a role and its display item together. When the file is missing, it clears the label
	''' instead, so ApplySettings later sees an empty path for that role.
	''' </summary>
	Private Sub AddApplication(ByVal roles As List(Of ProcessRole), ByVal role As ProcessRole, ByVal pathLabel As Label)

		Dim fileExists As Boolean = File.Exists(pathLabel.Text)
		If fileExists Then

			roles.Add(role)

			Dim itemText As String
			' Roles below services index ExecutablePaths directly. Later roles are shifted down by
			' 5, so a server item shows the name at role minus 5 with a different suffix from the
			' client items.
			If role < ProcessRole.services Then
				itemText = currentSettings.ExecutablePaths(role) & EncodedStrings.LoadString(-503802324)
			Else
				itemText = currentSettings.ExecutablePaths(role - 5) & EncodedStrings.LoadString(-503802308)
			End If

			CbApplication.Items.Add(itemText)

		Else

			pathLabel.Text = String.Empty

		End If

	End Sub

	''' <summary>
	''' Looks up roleValue in the Tag array. If the role is not listed, for example because its path
	''' was cleared, index 0 selects services.
	''' </summary>
	Private Sub SelectApplication(ByVal roleValue As Integer)

		Dim combo As ComboBox = CbApplication
		Dim roles() As ProcessRole = DirectCast(combo.Tag, ProcessRole())
		Dim index As Integer = 0
		For i As Integer = 0 To UBound(roles)
			If roles(i) = roleValue Then
				index = i
				Exit For
			End If
		Next i

		combo.SelectedIndex = index

	End Sub

	''' <summary>
	''' Copies the controls and currentSettings into AppContext.Services and AppContext.Launch.
	''' LaunchApplication reads only those objects, so this must run before it. The selected role is
	''' read last, from CbApplication.
	''' </summary>
	Private Sub ApplySettings()

		' write control settings to the services
		Dim services As HelperUtilities = AppContext.Services
		services.LocalAddress = DirectCast(CbLocalIp.SelectedItem, String)
		services.SocketTimeout = currentSettings.SocketTimeout
		services.ServiceTimeout = currentSettings.ServiceTimeout
		' Five entries: a fixed first text, then the four message boxes in the same order as their
		' registry keys.
		services.MessagesOfTheDay = New String() {EncodedStrings.LoadString(-503802292), TxtMotdSys.Text, TxtMotdEaw.Text, TxtMotdOp.Text, TxtMotd3.Text}
		' RemoveEmptyEntries drops empty pieces, so repeated or trailing separators add no empty
		' arguments, and an empty setting gives an empty array.
		services.ExtraArguments = currentSettings.ExtraArguments.Split(New String() {EncodedStrings.LoadString(-503799310)}, StringSplitOptions.RemoveEmptyEntries)
		services.Guard.PlayerLimit = currentSettings.MaxPlayers
		services.Guard.HoldMilliseconds = currentSettings.HeartbeatInterval
		services.Store.ExpirySeconds = currentSettings.ServerExpirySeconds

		' write control settings to configuration object
		Dim launch As LaunchState = AppContext.Launch

		launch.ServiceHosts.Directory = TxtDirectory.Text
		launch.ServiceHosts.Gamespy = TxtGamespy.Text
		launch.ServiceHosts.Http = TxtHttp.Text
		launch.ServiceHosts.Irc = TxtIrc.Text
		' Both arrays are indexed by role value and read as Folders(Role) & FileNames(Role) in
		' LaunchApplication. A cleared path gives empty strings here, so the joined path fails
		' File.Exists and only a beep results.
		launch.FileNames = New String() {Nothing, GetFileName(LblPathClient1.Text), GetFileName(LblPathClientEaw.Text), GetFileName(LblPathClientOp.Text), GetFileName(LblPathClient3.Text), Nothing, String.Empty, GetFileName(LblPathServerEaw.Text), GetFileName(LblPathServerOp.Text), GetFileName(LblPathServer3.Text)}
		launch.Folders = New String() {Nothing, GetDirectory(LblPathClient1.Text), GetDirectory(LblPathClientEaw.Text), GetDirectory(LblPathClientOp.Text), GetDirectory(LblPathClient3.Text), Nothing, String.Empty, GetDirectory(LblPathServerEaw.Text), GetDirectory(LblPathServerOp.Text), GetDirectory(LblPathServer3.Text)}

		' Width and height are parsed straight into launch.GameOptions.Resolution. If the text
		' does not split into exactly two digit-only parts, the loop retries with the default
		' resolution text, which overwrites any Width written by the failed attempt.
		Dim resolution As String = CbResolution.Text
		Dim dims() As String
		Dim parsed As Boolean
		Do
			dims = resolution.Split(New String() {EncodedStrings.LoadString(-503796728)}, StringSplitOptions.RemoveEmptyEntries)
			parsed = ((dims.Length = 2) AndAlso
				Integer.TryParse(dims(0), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, launch.GameOptions.Resolution.Width) AndAlso
				Integer.TryParse(dims(1), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, launch.GameOptions.Resolution.Height))
			If parsed Then
				Exit Do
			End If
			resolution = EncodedStrings.LoadString(-503797278)
		Loop

		' Each check box becomes 1 or 0 in GameOptions.
		If ChkSoftware.Checked Then
			launch.GameOptions.Software = 1
		Else
			launch.GameOptions.Software = 0
		End If
		If ChkWindowed.Checked Then
			launch.GameOptions.Windowed = 1
		Else
			launch.GameOptions.Windowed = 0
		End If
		If ChkBackdrop.Checked Then
			launch.GameOptions.Backdrop = 1
		Else
			launch.GameOptions.Backdrop = 0
		End If
		If ChkFps.Checked Then
			launch.GameOptions.Fps = 1
		Else
			launch.GameOptions.Fps = 0
		End If
		If ChkSpacedust.Checked Then
			launch.GameOptions.Spacedust = 1
		Else
			launch.GameOptions.Spacedust = 0
		End If

		launch.GameOptions.MasterVolume = TrbMaster.Value
		launch.GameOptions.MusicVolume = TrbMusic.Value
		launch.GameOptions.VoiceVolume = TrbVoice.Value

		' GetSelectedRole needs CbApplication to have a selection, which SelectApplication sets to
		' an index of zero or more.
		launch.Role = GetSelectedRole()

	End Sub

	''' <summary>
	''' Stores a system-native path into a config-native path.
	''' </summary>
	Private Function GetDirectory(ByVal systemPath As String) As String

		' introduce trailing directory separators, but keep empty string as is for later processing
		Dim result As String
		' An empty path stays empty. Otherwise the folder gets a trailing separator string, so
		' LaunchApplication can rebuild the full path by plain concatenation of Folders(role) and
		' FileNames(role).
		If (systemPath.Length > 0) Then
			result = Path.GetDirectoryName(systemPath)
			If Not result.EndsWith(EncodedStrings.LoadString(-503799139), StringComparison.Ordinal) Then
				result &= EncodedStrings.LoadString(-503799139)
			End If
		Else
			result = String.Empty
		End If
		Return result

	End Function

	''' <summary>
	''' Sets an app name (extracts it from path if necessary) stripped of separators.
	''' </summary>
	Private Function GetFileName(ByVal configPath As String) As String

		Dim result As String
		' Empty stays empty so that a cleared path gives an empty file name, matching
		' GetDirectory.
		If (configPath.Length > 0) Then
			result = Path.GetFileName(configPath)
		Else
			result = String.Empty
		End If
		Return result

	End Function

	''' <summary>
	''' Writes control settings to the registry.
	''' </summary>
	Private Sub SaveSettings()

		' Each write below uses the same section and key as the matching read in LoadSettings.
		' Changing only one side would make that value fall back to its default on the next start.
		Dim localIp As String = DirectCast(CbLocalIp.SelectedItem, String)

		WriteSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796847), localIp)
		WriteSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796808), currentSettings.SocketTimeout)
		WriteSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503796809), currentSettings.ServiceTimeout)

		' messages of the day
		WriteSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796770), TxtMotdSys.Text)
		WriteSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796965), TxtMotdEaw.Text)
		WriteSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503796900), TxtMotdOp.Text)
		WriteSetting(EncodedStrings.LoadString(-503796798), EncodedStrings.LoadString(-503797601), TxtMotd3.Text)

		WriteSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503797567), currentSettings.ExtraArguments)
		WriteSetting(EncodedStrings.LoadString(-503797533), EncodedStrings.LoadString(-503797520), currentSettings.MaxPlayers)
		WriteSetting(EncodedStrings.LoadString(-503797533), EncodedStrings.LoadString(-503797759), currentSettings.HeartbeatInterval)
		WriteSetting(EncodedStrings.LoadString(-503797729), EncodedStrings.LoadString(-503797715), currentSettings.ServerExpirySeconds)

		' services
		Dim number As Integer = CInt(GetServiceFlags())
		WriteSetting(EncodedStrings.LoadString(-503796851), EncodedStrings.LoadString(-503797699), number)

		WriteSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797665), TxtDirectory.Text)
		WriteSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797729), TxtGamespy.Text)
		WriteSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797649), TxtHttp.Text)
		WriteSetting(EncodedStrings.LoadString(-503797688), EncodedStrings.LoadString(-503797639), TxtIrc.Text)

		' paths
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797642), LblPathClient1.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797372), LblPathClientEaw.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797353), LblPathClientOp.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797337), LblPathClient3.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797323), LblPathServerEaw.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797308), LblPathServerOp.Text)
		WriteSetting(EncodedStrings.LoadString(-503802352), EncodedStrings.LoadString(-503797292), LblPathServer3.Text)

		' options
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797500), CbResolution.Text)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797481), ChkSoftware.Checked)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797468), ChkWindowed.Checked)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797451), ChkBackdrop.Checked)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797438), ChkFps.Checked)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797412), ChkSpacedust.Checked)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797396), TrbMaster.Value)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797381), TrbMusic.Value)
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797385), TrbVoice.Value)

		' custom programs
		WriteSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503802220), currentSettings.ExecutablePaths(1))
		WriteSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503796965), currentSettings.ExecutablePaths(2))
		WriteSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503796900), currentSettings.ExecutablePaths(3))
		WriteSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503797601), currentSettings.ExecutablePaths(4))
		WriteSetting(EncodedStrings.LoadString(-503802237), EncodedStrings.LoadString(-503802154), currentSettings.ExecutablePaths(5))

		' finally store selected application
		number = CInt(GetSelectedRole())
		WriteSetting(EncodedStrings.LoadString(-503797261), EncodedStrings.LoadString(-503797699), number)

	End Sub

	''' <summary>
	''' Saves a value to the registry.
	''' </summary>
	Private Sub WriteSetting(ByVal section As String, ByVal key As String, ByVal value As String)
		SaveSetting(AppContext.ApplicationName, section, key, value)
	End Sub

	''' <summary>
	''' Saves a value to the registry.
	''' </summary>
	Private Sub WriteSetting(ByVal section As String, ByVal key As String, ByVal value As Boolean)

		Dim val As String
		If value Then
			val = EncodedStrings.LoadString(-503802368)
		Else
			val = EncodedStrings.LoadString(-503802344)
		End If

		SaveSetting(AppContext.ApplicationName, section, key, val)

	End Sub

	''' <summary>
	''' Saves a value to the registry.
	''' </summary>
	Private Sub WriteSetting(ByVal section As String, ByVal key As String, ByVal value As Integer)
		' Invariant culture keeps the text readable by the digits-only read in ReadSetting. A
		' negative value is written with a sign and therefore reads back as the default.
		SaveSetting(AppContext.ApplicationName, section, key, value.ToString(Globalization.CultureInfo.InvariantCulture))
	End Sub

	''' <summary>
	''' Saves a value to the registry.
	''' </summary>
	Private Sub WriteSetting(ByVal section As String, ByVal key As String, ByVal value As Double)
		' Invariant culture writes a dot as the decimal point, which the AllowDecimalPoint read
		' expects.
		SaveSetting(AppContext.ApplicationName, section, key, value.ToString(Globalization.CultureInfo.InvariantCulture))
	End Sub

	''' <summary>
	''' Starts with no flags and ORs in one flag per checked box. The result is both saved and
	''' passed to Services.Start.
	''' </summary>
	Private Function GetServiceFlags() As ServiceFlags

		Dim flags As ServiceFlags

		If ChkDirectory.Checked Then
			flags = flags Or ServiceFlags.Directory
		End If
		If ChkGamespy.Checked Then
			flags = flags Or ServiceFlags.Gamespy
		End If
		If ChkHttp.Checked Then
			flags = flags Or ServiceFlags.Http
		End If
		If ChkIrc.Checked Then
			flags = flags Or ServiceFlags.Irc
		End If

		Return flags

	End Function

	''' <summary>
	''' Maps the selected index to a role through the array FillApplications stored in Tag, so it
	''' needs both that array and a selection.
	''' </summary>
	Private Function GetSelectedRole() As ProcessRole

		Dim roles() As ProcessRole = DirectCast(CbApplication.Tag, ProcessRole())
		Dim index As Integer = CbApplication.SelectedIndex
		Return roles(index)

	End Function

	''' <summary>
	''' Functions you need to perform on button link change goes here.
	''' </summary>
	Private Sub RefreshApplications()

		' Read before FillApplications clears the items, because clearing resets the selection.
		Dim role As Integer = CInt(GetSelectedRole())

		FillApplications()
		SelectApplication(role)

	End Sub

	''' <summary>
	''' Runs a tool through services.Guard when FindTool finds it, then waits for the tool to exit.
	''' DoEvents keeps the window responsive, but the caller has disabled CtrlMain, so the main
	''' controls accept no input meanwhile.
	''' </summary>
	Private Sub ResetNetwork()

		If AppContext.Services.Guard.FindTool(EncodedStrings.LoadString(-503802059)) Then

			AppContext.Services.Guard.StartTool()

			' hacky hacky, need an extra sec. to do the trick
			Threading.Thread.Sleep(1000)

			Dim watch As New Stopwatch()
			watch.Start()
			' DoEvents keeps the window painting while polling. After 30 * 1000 ms without
			' success, EndTool() is called and the launch continues regardless.
			Do Until AppContext.Services.Guard.ToolExited()
				Application.DoEvents()
				If watch.Elapsed.TotalMilliseconds > 30 * 1000 Then
					AppContext.Services.Guard.EndTool()
					Exit Do
				End If
			Loop

		End If

	End Sub

	''' <summary>
	''' Functions you need to perform on button link execution goes here.
	''' </summary>
	Private Sub LaunchApplication()

		' launched stays False unless a start succeeds. Every path that ends without a start
		' reaches the Beep below, except the cancelled kill prompt, which returns early without
		' one.
		Dim launched As Boolean
		Dim instanceFound As Boolean
		' Uses the role ApplySettings stored in AppContext.Launch, not the combo box directly.
		Dim isServices As Boolean = AppContext.Launch.Role = ProcessRole.services
		If isServices Then

			Dim flags As ServiceFlags = GetServiceFlags()
			launched = AppContext.Services.Start(flags)

			' The status text follows IsRunning(), not the value returned by the call above.
			If AppContext.Services.IsRunning() Then
				SttMain.Items(0).Text = EncodedStrings.LoadString(-503802043)
			Else
				SttMain.Items(0).Text = EncodedStrings.LoadString(-503802003)
			End If

		Else

			' Folder and name are joined as GetDirectory prepared them, with the folder already
			' ending in the separator string.
			Dim appPath As String = AppContext.Launch.Folders(AppContext.Launch.Role) & AppContext.Launch.FileNames(AppContext.Launch.Role)

			If File.Exists(appPath) Then

				' check if the application is already running
				Dim appNameNoExe As String = Path.GetFileNameWithoutExtension(appPath)
				Dim processes() As Process
				Try
					' Any failure to list processes is treated as no running instance.
					processes = Process.GetProcessesByName(appNameNoExe)
				Catch
					processes = New Process() {}
				End Try

				' list all running instances and check their path.
				If processes.Length > 0 Then
					Dim processPath As String
					For i As Integer = 0 To UBound(processes)
						Try
							' A process whose main module cannot be read gets an empty path and
							' counts as a different program, so it is never killed.
							processPath = processes(i).MainModule.FileName
						Catch
							processPath = String.Empty
						End Try
						If processPath.Equals(appPath, StringComparison.OrdinalIgnoreCase) Then
							instanceFound = True
						Else
							' Non-matching entries are set to Nothing so that only instances at
							' appPath are killed.
							processes(i) = Nothing
						End If
					Next i

					' give option to kill the instance
					If instanceFound Then
						' Cancel leaves through Exit Sub without writing game files or beeping.
						If MsgBox(appPath & EncodedStrings.LoadString(-503801995), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) = MsgBoxResult.Ok Then
							For i As Integer = 0 To UBound(processes)
								If Not processes(i) Is Nothing Then
									Try
										' Kill failures are ignored and the launch continues.
										processes(i).Kill()
									Catch

									End Try
								End If
							Next

							' wait for the killed instances to release the file handle
							Threading.Thread.Sleep(1000)

						Else
							Exit Sub
						End If
					End If

				End If

				' write the options into the program's files
				launched = AppContext.Launch.WriteGameFiles()

				If launched Then

					' start if status and bool variable are ok
					Dim processStartInfo As New ProcessStartInfo
					With processStartInfo
						.FileName = appPath
						.WorkingDirectory = AppContext.Launch.Folders(AppContext.Launch.Role)
						' With UseShellExecute False, appPath is started directly, with its own
						' folder as the working directory.
						.UseShellExecute = False
					End With

					Dim launchProcess As New Process

					' add an exit handler and let us know when app quits
					With launchProcess
						' The handler and EnableRaisingEvents are set before Start, so
						' OnProcessExited receives the exit and disposes this Process.
						AddHandler .Exited, AddressOf OnProcessExited
						.EnableRaisingEvents = True
						.StartInfo = processStartInfo

						Try
							launched = .Start()
						Catch
							launched = False
						End Try

						If launched Then

							' set affinity to force 1 core only
							Dim cpus As Integer = Environment.ProcessorCount
							' Affinity errors are swallowed, and the launch still counts as
							' successful.
							Try
								If cpus >= 4 Then

									Select Case AppContext.Launch.Role

										Case ProcessRole.client1
											.ProcessorAffinity = New IntPtr(1)

										Case ProcessRole.client2Eaw
											.ProcessorAffinity = New IntPtr(2)

										Case ProcessRole.client2Op
											.ProcessorAffinity = New IntPtr(4)

										Case ProcessRole.client3
											.ProcessorAffinity = New IntPtr(8)

									End Select

								ElseIf cpus >= 2 Then

									Select Case AppContext.Launch.Role

										Case ProcessRole.client1
											.ProcessorAffinity = New IntPtr(1)

										Case ProcessRole.client2Eaw
											.ProcessorAffinity = New IntPtr(2)

										Case ProcessRole.client2Op
											.ProcessorAffinity = New IntPtr(1)

										Case ProcessRole.client3
											.ProcessorAffinity = New IntPtr(2)

									End Select

								End If
							Catch

							End Try

						Else
							' Disposed here only when Start failed; a started process is disposed
							' by OnProcessExited.
							.Dispose()
						End If
					End With

				End If

			End If

		End If

		If Not launched Then
			Beep()
		End If

	End Sub

	Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

		' Initialize must come first, because the title, the settings reads and ApplySettings all
		' use AppContext. Calling ApplySettings at load fills Services and Launch with stored
		' values before any button is pressed.
		AppContext.Initialize()
		Me.Text = AppContext.WindowTitle & EncodedStrings.LoadString(-503802650)

		' restore registry settings
		InitializeControls()
		LoadSettings()
		ApplySettings()

	End Sub

	Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

		' write settings back
		SaveSettings()
		' Shutdown runs after SaveSettings, which still reads AppContext.ApplicationName.
		AppContext.Shutdown()

	End Sub

	Private Sub BttnStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BttnStart.Click

		' change cursor for more intuitive feedback
		Me.Cursor = Cursors.WaitCursor

		' Disabling CtrlMain blocks further input while ResetNetwork's DoEvents loop and the
		' launch run.
		CtrlMain.Enabled = False

		' store settings persistent
		SaveSettings()

		' The check box is not among the saved settings and is cleared after one reset, so each
		' reset must be requested again.
		If ChkNetsh.Checked Then
			ResetNetwork()
			ChkNetsh.Checked = False
		End If

		' copy control to variables
		ApplySettings()

		' launch selected application
		LaunchApplication()

		CtrlMain.Enabled = True
		Me.Cursor = Cursors.Default

	End Sub

	''' <summary>
	''' Refreshes the address list while keeping the current choice; if that address is gone,
	''' SelectLocalIp falls back to the fixed address.
	''' </summary>
	Private Sub BttnLocalIp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BttnLocalIp.Click

		Dim selectedIp As String = DirectCast(CbLocalIp.SelectedItem, String)
		FillLocalIps()
		SelectLocalIp(selectedIp)

	End Sub

	''' <summary>
	''' Manager function that signals close of launch game process (external application).
	''' </summary>
	Private Sub OnProcessExited(ByVal sender As Object, ByVal e As EventArgs)
		' Exited fires on a thread-pool thread because no SynchronizingObject is set. This handler
		' only disposes the Process and touches no controls.
		Dim exitedProcess As Process = DirectCast(sender, Process)
		exitedProcess.Dispose()
	End Sub

	''' <summary>
	''' Managedfunction for setting of application.
	''' </summary>
	Private Sub BttnPath_Click(ByVal sender As Object, ByVal e As EventArgs)

		' Shared by the seven browse buttons; the sender's name selects which label to edit.
		Dim clickedButton As Button = DirectCast(sender, Button)

		' which button clicked
		Dim which As String = EncodedStrings.LoadString(-503802851) & clickedButton.Name.Substring(4)

		' Passing True makes Controls.Find search nested containers. The button name minus its
		' first four characters, such as PathClient1 from BttnPathClient1, placed after a fixed
		' prefix, must name an existing label, or foundControls(0) throws.
		Dim foundControls() As Control = Me.Controls.Find(which, True)
		Dim pathLabel As Label = DirectCast(foundControls(0), Label)

		' get kind of application
		Dim kind As String = pathLabel.Name

		' set some description and path stuff
		Dim fileName As String = pathLabel.Text

		' set strings
		If kind.Contains(EncodedStrings.LoadString(-503802857)) Then
			' Label names containing a fixed marker get one description and a fixed suggested file
			' name. All others get the other description and keep their current file name as the
			' suggestion.
			kind = EncodedStrings.LoadString(-503798665)
			fileName = EncodedStrings.LoadString(-503802846)
		Else
			kind = EncodedStrings.LoadString(-503798692)
			fileName = Path.GetFileName(fileName)
		End If

		' application file finder
		Dim dialog As OpenFileDialog = DlgFile
		' The title and filter are both built around the chosen description.
		dialog.Title = EncodedStrings.LoadString(-503802803) & kind & EncodedStrings.LoadString(-503792003)
		dialog.Filter = EncodedStrings.LoadString(-503802773) & kind & EncodedStrings.LoadString(-503802780)
		dialog.FileName = fileName

		' Cancel leaves the label, the dialog folder and the application list untouched.
		If dialog.ShowDialog() = DialogResult.OK Then

			fileName = dialog.FileName

			' set component start path
			dialog.InitialDirectory = Path.GetDirectoryName(fileName)

			' set description
			pathLabel.Text = fileName

			' Rebuilds CbApplication so a newly valid program appears, keeping the selected role
			' if it is still listed.
			RefreshApplications()

		End If
	End Sub

	''' <summary>
	''' Managedfunction for resetting of application.
	''' </summary>
	Private Sub BttnClearPath_Click(ByVal sender As Object, ByVal e As EventArgs)

		Dim clickedButton As Button = DirectCast(sender, Button)

		' which button clicked
		Dim which As String = EncodedStrings.LoadString(-503802851) & clickedButton.Name.Substring(9)

		' Dropping nine characters from BttnClearPathClient1 leaves PathClient1, the same tail
		' BttnPath_Click gets from BttnPathClient1, so both buttons find the same label.
		Dim foundControls() As Control = Me.Controls.Find(which, True)
		Dim pathLabel As Label = DirectCast(foundControls(0), Label)

		which = pathLabel.Text

		' An empty label needs no rebuild. Otherwise clearing it removes its role from
		' CbApplication, and a selection on that role falls back to services.
		If (which.Length > 0) Then

			pathLabel.Text = String.Empty

			RefreshApplications()

		End If
	End Sub

End Class
