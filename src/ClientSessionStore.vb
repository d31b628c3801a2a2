Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading

Partial Public NotInheritable Class ClientSessionStore
	Inherits DisposableBase

	''' <summary>
	''' Maps each registered user name to its ticket id; it is kept in step with clientsByEmail and
	''' tickets, as Register adds to all three together.
	''' </summary>
	Private clientsByName As New Dictionary(Of String, Long)
	Private clientsByEmail As New Dictionary(Of String, Long)
	Private tickets As New Dictionary(Of Long, Ticket)
	''' <summary>
	''' Key is the address text built in UpdateServer from the IP and port fields. PurgeServers
	''' rebuilds this key from the server payload, so both forms must produce the same text.
	''' </summary>
	Private serverIds As New Dictionary(Of String, Long)
	Private servers As New Dictionary(Of Long, ServerInfo)
	Private gate As New SemaphoreSlim(1, 1)
	Private clock As New Stopwatch
	''' <summary>
	''' One counter hands out ids to both tickets and servers, so an id is never shared between the
	''' two kinds. Ids start at 1, which lets callers treat positive results as ids and negative
	''' results as error codes.
	''' </summary>
	Private lastId As Long

	''' <summary>
	''' Index 0 is a trailer and the empty-list reply for format 1, index 1 holds the 8-byte header
	''' for format 2, index 2 is the empty-list reply for format 2, and index 3 is the key passed to
	''' EncodeResponse.
	''' </summary>
	Private responseTemplates As Byte()() = {Encoding.UTF8.GetBytes(EncodedStrings.LoadString(-503793021)), HelperUtilities.ConvertHex(EncodedStrings.LoadString(-503799479)), HelperUtilities.ConvertHex(EncodedStrings.LoadString(-503799458)), HelperUtilities.ConvertHex(EncodedStrings.LoadString(-503799435))}
	''' <summary>
	''' One MD5 instance is reused by Authenticate. It is only reached from Execute while the gate
	''' is held, so two calls never hash at the same time.
	''' </summary>
	Private hasher As MD5 = MD5.Create()

	''' <summary>
	''' Compared against stopwatch seconds in PurgeServers; a server whose last update is at least
	''' this old is removed.
	''' </summary>
	Public ExpirySeconds As Double

	Public Sub New()
		clock.Start()
	End Sub

	Public Function GetVersion() As Integer
		Return 0
	End Function

	''' <summary>
	''' The id is not used; the token is six characters from the helper.
	''' </summary>
	Public Function CreateToken(ByVal id As Integer) As String
		Return HelperUtilities.RandomString(6)
	End Function

	Public Function IsValidToken(ByVal id As Integer, ByVal token As String) As Boolean
		Return (token.Length = 8)
	End Function

	''' <summary>
	''' Runs every command while holding a single-slot semaphore, so all dictionaries and lastId
	''' change one command at a time. Negative results are error codes: -1 unknown or taken name, -2
	''' email, -3 bad password proof, -4 unknown server or bad port, -5 nothing purged, -6 bad list
	''' format or oversized reply. List and purge report success as Long.MaxValue. Some commands
	''' return extra output through data.
	''' </summary>
	Public Function Execute(ByVal kind As CommandKind, ByRef data As Object) As Long
		gate.Wait()
		Dim result As Long
		Try
			Select Case kind
				Case CommandKind.LookupName
					Dim name As String = CType(data, String)
					If clientsByName.ContainsKey(name) Then
						result = clientsByName.Item(name)
					Else
						result = -1L
					End If
				Case CommandKind.LookupEmail
					Dim email As String = CType(data, String)
					If clientsByEmail.ContainsKey(email) Then
						result = clientsByEmail.Item(email)
					Else
						result = -2L
					End If
				Case CommandKind.Register
					' Expects user name, email and password in fields 0 to 2. The name is checked
					' before the email, so if both are taken the result is -1.
					Dim fields As String() = CType(data, String())
					If clientsByName.ContainsKey(fields(0)) Then
						result = -1L
					ElseIf clientsByEmail.ContainsKey(fields(1)) Then
						result = -2L
					Else
						Dim ticket As Ticket
						ticket = New Ticket()
						lastId += 1
						ticket.Id = lastId
						ticket.UserName = fields(0)
						ticket.Email = fields(1)
						ticket.Password = fields(2)
						clientsByName.Add(fields(0), lastId)
						clientsByEmail.Add(fields(1), lastId)
						tickets.Add(lastId, ticket)
						result = lastId
					End If
				Case CommandKind.Logout
				Case CommandKind.Login
					Dim parts As String() = CType(data, String())
					' Cleared first, so every failed login returns Nothing in data; only
					' Authenticate puts a reply there.
					data = Nothing
					Dim id As Long
					' NumberStyles.None rejects signs, spaces and separators. If the text is not a
					' plain number, the id comes from the email lookup, and only after the name is
					' also found to be registered.
					If Not Long.TryParse(parts(0), NumberStyles.None, CultureInfo.InvariantCulture, id) Then
						If clientsByName.ContainsKey(parts(1)) Then
							If clientsByEmail.ContainsKey(parts(2)) Then
								id = clientsByEmail.Item(parts(2))
							Else
								result = -2L
								Exit Select
							End If
						Else
							result = -1L
							Exit Select
						End If
					End If
					Dim ticket As Ticket = Nothing
					If Not tickets.TryGetValue(id, ticket) Then
						result = -1L
					ElseIf ticket.UserName.Equals(parts(1), StringComparison.Ordinal) Then
						If ticket.Email.Equals(parts(2), StringComparison.Ordinal) Then
							result = Authenticate(parts, ticket, data)
						Else
							result = -2L
						End If
					Else
						result = -1L
					End If
				Case CommandKind.UpdateServer
					Dim fields As String() = CType(data, String())
					' The host and port are joined into the lookup key. A repeat update for the
					' same key only refreshes metadata and LastSeen.
					Dim address As String = fields(0) & EncodedStrings.LoadString(-503792159) & fields(1)
					Dim server As ServerInfo
					If serverIds.ContainsKey(address) Then
						result = serverIds.Item(address)
						server = servers.Item(result)
					Else
						Dim port As Integer
						' A port must parse as plain digits and be at most 65535. Otherwise the
						' server is not created and later metadata steps are skipped through the
						' result check.
						If Int32.TryParse(fields(1), NumberStyles.None, CultureInfo.InvariantCulture, port) AndAlso port <= 65535 Then
							Dim ip As IPAddress
							ip = IPAddress.Parse(fields(0))
							server = New ServerInfo()
							lastId += 1
							server.Id = lastId
							server.Payload = ip.GetAddressBytes()
							' Widens the address bytes to six, then stores the port big-endian in
							' bytes 4 and 5. For example, port 27960 (0x6D38) becomes 0x6D then
							' 0x38.
							ReDim Preserve server.Payload(5)
							server.Payload(4) = CByte(port >> 8)
							server.Payload(5) = CByte(port And 255)
							serverIds.Add(address, lastId)
							servers.Add(lastId, server)
							result = lastId
						Else
							server = Nothing
							result = -4L
						End If
					End If
					' Applies to both new and existing servers; fields 2 to 6 must be present even
					' when only the timestamp changes.
					If result > 0L Then
						server.Name = fields(2)
						server.Host = fields(3)
						server.Path = fields(4)
						server.Owner = fields(5)
						server.Tag = fields(6)
						server.LastSeen = clock.Elapsed.TotalSeconds
					End If
				Case CommandKind.TouchServer
					Dim address As String = CType(data, String)
					If serverIds.ContainsKey(address) Then
						result = serverIds.Item(address)
						Dim server As ServerInfo = servers.Item(result)
						server.LastSeen = clock.Elapsed.TotalSeconds
					Else
						result = -4L
					End If
				Case CommandKind.RemoveServer
					Dim address As String = CType(data, String)
					If serverIds.ContainsKey(address) Then
						result = serverIds.Item(address)
						serverIds.Remove(address)
						servers.Remove(result)
					Else
						result = -4L
					End If
				Case CommandKind.ListServers
					Dim filter As String() = CType(data, String())
					Dim format As Integer
					' An empty format field selects format 1. Any other text must parse to exactly
					' 2; a failed parse leaves format at 0, which is rejected with -6.
					If filter(3).Length = 0 Then
						format = 1
					Else
						Int32.TryParse(filter(3), NumberStyles.None, CultureInfo.InvariantCulture, format)
						If Not format = 2 Then
							result = -6L
							Exit Select
						End If
					End If
					If servers.Count = 0 Then
						If format = 1 Then
							data = responseTemplates(0)
						Else
							data = responseTemplates(2)
						End If
					Else
						Dim response As Byte()
						Dim stream As MemoryStream
						stream = New MemoryStream(512)
						Try
							If format = 2 Then
								stream.Write(responseTemplates(1), 0, 8)
							End If
							' Name, host and path must all match the filter exactly. Each match
							' adds six payload bytes.
							For Each entry As KeyValuePair(Of Long, ServerInfo) In servers
								Dim server As ServerInfo = entry.Value
								If server.Name.Equals(filter(0), StringComparison.Ordinal) Then
									If server.Host.Equals(filter(1), StringComparison.Ordinal) Then
										If server.Path.Equals(filter(2), StringComparison.Ordinal) Then
											If format = 1 Then
												stream.Write(server.Payload, 0, 6)
											Else
												stream.Write(server.Payload, 0, 5)
												stream.WriteByte(server.Payload(5))
											End If
										End If
									End If
								End If
							Next
							' Only the first seven bytes of template 0 are used as the trailer.
							' For example, three matches in format 2 give 8 + 18 + 7 = 33 bytes.
							stream.Write(responseTemplates(0), 0, 7)
							response = stream.ToArray
						Finally
							stream.Dispose()
						End Try
						Dim length As Integer = response.Length
						' The 256-byte cap allows up to 41 servers in format 1 (253 bytes) and 40
						' in format 2 (255 bytes).
						If length > 256 Then
							data = Nothing
							result = -6L
							Exit Select
						End If
						If format = 2 Then
							Dim offset As Integer
							Dim remaining As Integer = length
							' Pads to 256 bytes so the key XOR in EncodeResponse stays inside the
							' array even when the reply is shorter than the key. The plain 8-byte
							' header is then copied back over the encoded start, and the array is
							' trimmed to its real length.
							ReDim Preserve response(255)
							EncodeResponse(responseTemplates(3), response, offset, remaining)
							Array.Copy(responseTemplates(1), 0, response, 0, 8)
							ReDim Preserve response(length - 1)
						End If
						data = response
					End If
					' Reached on both the empty and non-empty paths, so any list that was built
					' reports success.
					result = Long.MaxValue
				Case CommandKind.PurgeServers
					result = -5L
					If servers.Count > 0 Then
						Dim elapsed As Double = clock.Elapsed.TotalSeconds
						' Expired entries are collected first, because a Dictionary cannot be
						' changed while it is being enumerated.
						Dim expired As Queue(Of ServerInfo)
						expired = New Queue(Of ServerInfo)
						For Each entry As KeyValuePair(Of Long, ServerInfo) In servers
							If (elapsed - entry.Value.LastSeen) >= ExpirySeconds Then
								expired.Enqueue(entry.Value)
							End If
						Next
						If expired.Count > 0 Then
							Do
								Dim server As ServerInfo = expired.Dequeue
								Dim address As StringBuilder
								address = New StringBuilder(32)
								' Rebuilds the dotted address and decimal port from the payload.
								' The port arithmetic is done in Integer, so 255 * 256 + 255 does
								' not overflow a Byte.
								address.Append(server.Payload(0))
								address.Append("."c)
								address.Append(server.Payload(1))
								address.Append("."c)
								address.Append(server.Payload(2))
								address.Append("."c)
								address.Append(server.Payload(3))
								address.Append(":"c)
								address.Append(server.Payload(4) * 256 + server.Payload(5))
								serverIds.Remove(address.ToString)
								servers.Remove(server.Id)
							Loop Until expired.Count = 0
							result = Long.MaxValue
						End If
					End If
			End Select
		Finally
			' The count is checked so that a slot is released only while it is held.
			If gate.CurrentCount = 0 Then gate.Release()
		End Try
		Return result
	End Function

	Protected Overrides Sub Release(ByVal disposing As Boolean)
		' Frees a slot that might still be held before disposing, so a waiting thread is not left
		' blocked on a disposed semaphore.
		If gate.CurrentCount = 0 Then gate.Release()
		gate.Dispose()
	End Sub

	''' <summary>
	''' Hashes the stored password, then builds a prefix from the hash, email and name. The client's
	''' proof in parts(4) must equal the MD5 hex of prefix + parts(5) + parts(3) + hash, compared by
	''' ordinal, so hex case matters. The reply swaps parts(3) and parts(5), so it never simply
	''' echoes the proof back.
	''' </summary>
	Private Function Authenticate(ByVal parts As String(), ByVal ticket As Ticket, ByRef response As Object) As Long
		Dim bytes As Byte() = Encoding.UTF8.GetBytes(ticket.Password)
		bytes = hasher.ComputeHash(bytes)
		Dim passwordHash As String = HelperUtilities.ConvertHex(bytes)
		Dim prefix As String = passwordHash & EncodedStrings.LoadString(-503796090) & parts(2) & EncodedStrings.LoadString(-503796017) & parts(1)
		Dim text As String = prefix & parts(5) & parts(3) & passwordHash
		bytes = Encoding.UTF8.GetBytes(text)
		bytes = hasher.ComputeHash(bytes)
		text = HelperUtilities.ConvertHex(bytes)
		Dim result As Long
		If text.Equals(parts(4), StringComparison.Ordinal) Then
			text = prefix & parts(3) & parts(5) & passwordHash
			bytes = Encoding.UTF8.GetBytes(text)
			bytes = hasher.ComputeHash(bytes)
			response = HelperUtilities.ConvertHex(bytes)
			result = ticket.Id
		Else
			result = -3L
		End If
		Return result
	End Function

	''' <summary>
	''' The first byte, XORed with a constant, gives the key length n. Bytes 1 to key.Length are
	''' unmasked with the key, and bytes 1 to n seed the table. The rest after offset 1 + n is then
	''' XORed with the keystream. If n is zero, the Mod in SetupTable divides by zero.
	''' </summary>
	Private Sub EncodeResponse(ByVal key As Byte(), ByVal data As Byte(), ByRef offset As Integer, ByRef length As Integer)
		Dim table As UInteger() = New UInteger(325) {}
		data(0) = CByte(data(0) Xor &HECUI)
		Dim i As Integer
		For i = 1 To key.Length Step 1
			data(i) = data(i) Xor key(i - 1)
		Next i
		SetupTable(data, table, data(0))
		offset = 1 + data(0)
		length -= offset
		If length >= 6 Then
			ApplyKeyStream(table, data, data(0) + 1, length)
			' Tells the caller how many bytes remain after the last six of the encoded region.
			length -= 6
		Else
			offset = -1
			length = 0
		End If
	End Sub

	Private Sub ApplyKeyStream(ByVal table As UInteger(), ByVal data As Byte(), ByVal position As Integer, ByVal count As Integer)
		' The index counts bytes, and index >> 2 picks the UInteger. Starting at 1236 = 309 * 4
		' reads the 16 words table(309) to table(324), least significant byte first.
		Dim index As Integer = 1236
		Dim start As Integer = 1236
		RefillTable(table, 309, 16)
		For count = count - 1 To 0 Step -1
			' Each refill supplies 63 bytes before the index wraps and the same 16 words are
			' regenerated.
			If index - start = 63 Then
				index = start
				RefillTable(table, index >> 2, 16)
			End If
			data(position) = data(position) Xor CByte((table(index >> 2) >> ((index And 3) << 3)) And 255UI)
			position += 1
			index += 1
		Next
	End Sub

	''' <summary>
	''' Cursor, the two state words and the step value are kept in table(304) to table(307) between
	''' calls. The inner loop pushes states into the three 16-word areas at 256, 272 and 288 while
	''' the step stays below 65536. Each outer pass writes one output word, steps the cursor back,
	''' and reloads state from those areas.
	''' </summary>
	Private Sub RefillTable(ByVal table As UInteger(), ByVal start As Integer, ByVal count As Integer)
		Dim cursor As UInteger = table(304)
		Dim stateX As UInteger = table(305)
		Dim stateY As UInteger = table(306)
		Dim stepValue As UInteger = table(307)
		Dim mixed As UInteger
		Dim last As Integer = start + count
		Do While start < last
			Dim slot As Integer = CInt(cursor) + 272
			Do While stepValue < 65536
				stateX += stepValue
				slot += 1
				stateY += stateX
				stateX += stateY
				table(slot - 17) = stateX
				table(slot - 1) = stateY
				mixed = (stateY << 24) Or (stateY >> 8)
				table(slot + 15) = stepValue
				stepValue <<= 1
				cursor += 1UI
				stateX = stateX Xor table(CInt(stateX And 255UI))
				mixed = mixed Xor table(CInt(mixed And 255UI))
				stateY = (mixed << 24) Or (mixed >> 8)
				mixed = (stateX >> 24) Or (stateX << 8)
				mixed = mixed Xor table(CInt(mixed And 255UI))
				stateY = stateY Xor table(CInt(stateY And 255UI))
				stateX = (mixed >> 24) Or (mixed << 8)
			Loop
			stateY = stateY Xor stateX
			table(start) = stateY
			start += 1
			cursor -= 1UI
			stateX = table(CInt(cursor) + 256)
			stepValue = table(CInt(cursor) + 272)
			stateX = Not stateX
			stateY = (stateX << 24) Or (stateX >> 8)
			stateY = stateY Xor table(CInt(stateY And 255UI))
			stepValue = stepValue Xor table(CInt(stepValue And 255UI))
			stateX = (stateY << 24) Or (stateY >> 8)
			mixed = (stepValue >> 24) Or (stepValue << 8)
			stateX = stateX Xor table(CInt(stateX And 255UI))
			mixed = mixed Xor table(CInt(mixed And 255UI))
			stateY = (mixed >> 24) Or (mixed << 8)
			' The reloaded step is the stored step doubled plus one. For example, a stored 32768
			' gives 65537, so the next inner loop does not run.
			stepValue = (table(CInt(cursor) + 288) << 1) + 1UI
		Loop
		table(304) = cursor
		table(305) = stateX
		table(306) = stateY
		table(307) = stepValue
	End Sub

	Private Sub InitializeTable(ByVal table As UInteger())
		Dim stateY, stateX As UInteger
		Dim mixed As UInteger
		Dim stepValue As UInteger = 1UI
		table(304) = 0UI
		' Halving 32768 down to zero makes this loop run 16 times. It fills one slot in each of
		' the three areas per pass, leaving the cursor at 16 and the step at 65536.
		Dim remaining As Integer = 32768
		Do While remaining <> 0
			stateX += stepValue
			stateY += stateX
			stateX += stateY
			table(CInt(table(304)) + 256) = stateX
			table(CInt(table(304)) + 272) = stateY
			table(CInt(table(304)) + 288) = stepValue
			table(304) += 1UI
			mixed = (stateY << 24) Or (stateY >> 8)
			stateX = stateX Xor table(CInt(stateX And 255UI))
			mixed = mixed Xor table(CInt(mixed And 255UI))
			stateY = (mixed << 24) Or (mixed >> 8)
			mixed = (stateX >> 24) Or (stateX << 8)
			mixed = mixed Xor table(CInt(mixed And 255UI))
			stateY = stateY Xor table(CInt(stateY And 255UI))
			stateX = (mixed >> 24) Or (mixed << 8)
			stepValue <<= 1
			remaining >>= 1
		Loop
		table(305) = stateX
		table(306) = stateY
		table(307) = stepValue
		table(308) = 0UI
	End Sub

	''' <summary>
	''' Four rounds each shift every word left by 8 bits and add its index, then run two key-driven
	''' swap passes. After all rounds, each word holds one permuted byte per round. The final XOR
	''' with k and InitializeTable prepare the generator state.
	''' </summary>
	Private Sub SetupTable(ByVal key As Byte(), ByVal table As UInteger(), ByVal keyLength As Integer)
		Dim round As Integer = 0
		Dim accumulator As Byte
		Do
			Dim i As Integer = 0
			Do
				table(i) = (table(i) << 8) + CUInt(i)
				i += 1
			Loop While i <= 255
			accumulator = CByte(round)
			Dim pass As Integer = 0

			Do
				Dim j As Integer = 0
				Do
					Dim saved As UInteger = table(j)
					' Key bytes are read from index 1, because index 0 of the buffer holds the
					' length. The Byte conversion keeps the accumulator within 0 to 255 as a table
					' index.
					accumulator += CByte(saved + key((j Mod keyLength) + 1))
					table(j) = table(accumulator)
					table(accumulator) = saved
					j += 1
				Loop While j <= 255
				pass += 1
			Loop While pass <= 1
			round += 1
		Loop While round <= 3

		For k As Integer = 0 To 255 Step 1
			table(k) = table(k) Xor CUInt(k)
		Next k
		InitializeTable(table)
	End Sub

End Class
