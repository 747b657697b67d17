Public Class Puzzle

	Public Max As Integer
	Public Width As Integer
	Public Height As Integer
	Public Cells As New List(Of Cell)
	Public Pairs As New List(Of Pair)
	Public Digits(9) As Digit
	Public HorizontalPairs(,) As Pair
	Public VerticalPairs(,) As Pair
	Public Combis(99) As Combi
	Public ActiveCombis As New List(Of Combi)
	Public DLXScore As Double
	Public InitialSingles As Integer
	Public MaxInitialSingles As Integer = 5
	Public Hashes As New Hashes

	''' <summary>
	''' size must be at most 10, because Digits holds 0 to 9 and Combis is indexed d1 * 10 + d2.
	''' </summary>
	Public Sub SetSize(ByVal size As Integer)

		ActiveCombis.Clear()

		' clean up old stuff
		If Cells.Count > 0 Then
			For Each c As Cell In Cells
				c.Clear()
			Next
			Cells.Clear()
		End If
		If Pairs.Count > 0 Then
			For Each p As Pair In Pairs
				p.Clear()
			Next
			Pairs.Clear()
		End If

		For d1 As Integer = 0 To 9
			If d1 >= size Then
				If Digits(d1) IsNot Nothing Then
					Digits(d1).Cells.Clear()
					Digits(d1) = Nothing
				End If
			ElseIf Digits(d1) Is Nothing Then
				Digits(d1) = New Digit(d1)
			Else
				Digits(d1).Cells.Clear()
			End If

			For d2 As Integer = d1 To 9
				Dim i = d1 * 10 + d2
				Dim j = d2 * 10 + d1
				If d1 >= size Or d2 >= size Then
					If Combis(i) IsNot Nothing Then
						Combis(i).Clear()
						Combis(i) = Nothing
						' Both slots are cleared so the shared object does not survive under the
						' reversed index.
						Combis(j) = Nothing
					End If
				Else
					If Combis(i) Is Nothing Then
						Combis(i) = New Combi(d1, d2)
						' Both digit orders share one Combi object, so Combis(37) and Combis(73)
						' give the same combination. ActiveCombis gets it only once because d2
						' starts at d1.
						If i <> j Then Combis(j) = Combis(i)
					Else
						Combis(i).Clear()
					End If
					ActiveCombis.Add(Combis(i))
				End If
			Next
		Next

		' Size n gives n rows and n+1 columns, so there are twice as many cells as combinations.
		' For example, size 7 gives 7 x 8 = 56 cells and 28 combinations, one tile each.
		Max = size - 1
		Height = size
		Width = size + 1
		' A row has Width - 1 horizontal pairs and a column has Height - 1 vertical pairs, hence
		' these upper bounds.
		ReDim HorizontalPairs(Height - 1, Width - 2)
		ReDim VerticalPairs(Height - 2, Width - 1)

		For y As Integer = 0 To Height - 1
			For x As Integer = 0 To Width - 1

				' add a new cell
				Cells.Add(New Cell(Me, Cells.Count, x, y))

				If y > 0 Then
					' add a new vertical pair
					VerticalPairs(y - 1, x) = New Pair(Me(x, y - 1), Me(x, y), Pairs.Count)
					Pairs.Add(VerticalPairs(y - 1, x))
				End If
				If x > 0 Then
					' add a new horizontal pair
					HorizontalPairs(y, x - 1) = New Pair(Me(x - 1, y), Me(x, y), Pairs.Count)
					Pairs.Add(HorizontalPairs(y, x - 1))
				End If
			Next
		Next
		' Peers are set up only after every pair exists.
		For Each p In Pairs
			p.InitPeers()
		Next
		Reset()
	End Sub
	Public Sub Reset()
		For Each p As Pair In Pairs
			p.Reset()
		Next
		For Each Cell As Cell In Cells
			Cell.Reset()
		Next
		' Digits(0) to Digits(Max) are created by SetSize, so Reset must not run before the first
		' SetSize.
		For i = 0 To Max
			Digits(i).Cells.Clear()
		Next
		For Each c In ActiveCombis
			c.Reset()
		Next
	End Sub
	Default Public ReadOnly Property Cell(ByVal x As Integer, ByVal y As Integer) As Cell
		Get
			' There is no bounds check, so an x outside 0 to Width - 1 lands on a cell in a
			' neighbouring row.
			Return Cells(y * Width + x)
		End Get
	End Property


	''' <summary>
	''' Generate a new puzzle
	''' </summary>
	''' <remarks>
	''' This method creates a random tiling, fills it with random tiles and repeats until the puzzle has exactly one solution.
	''' </remarks>
	Public Sub Generate()
		Dim solved As Boolean = False
		' Each attempt builds a fresh tiling and digit layout. It is kept only when DLX finds
		' exactly one solution and no more than MaxInitialSingles initial singles.
		While Not solved
			' clear the current preset stuff
			Reset()
			' add the root node of the cell chain
			Dim root As New Node(True)
			Dim done As Boolean = False

			Dim rnd As New Random

			' create random pair values
			For Each p As Pair In Pairs
				p.RandomNumber = rnd.Next
			Next

			' create random cell values and add to DLX chain
			For Each c As Cell In Cells
				c.RandomNumber = rnd.Next
				' This links c in just before root, at the tail of the circular list. The links of
				' c are set first so the two neighbour updates can go through them.
				c.PrevNode = root.PrevNode ' add to end of DLX chain
				c.NextNode = root
				c.NextNode.PrevNode = c
				c.PrevNode.NextNode = c
				c.Peers.Sort()
			Next
			RecurseGen(root, done)

			' fill all joined pairs with a random tile
			While Not FillRandomTiles(rnd)
				' keep filling squares with random tiles until a solution is available
			End While

			' use dlx to count number of solutions
			Dim dlx As New DLX(Me)
			dlx.Solve()

			' DLXScore is SPW averaged over the number of combinations.
			solved = dlx.SolutionCount = 1 And dlx.InitialSingles <= MaxInitialSingles
			DLXScore = dlx.SPW / ActiveCombis.Count
			InitialSingles = dlx.InitialSingles
		End While
		For Each p As Pair In Pairs
			' The tiling was only needed to place the digits, so every pair goes back to Unknown
			' and the player starts with no tile borders.
			p.Status = PairStatus.Unknown
		Next
	End Sub

	''' <summary>
	''' Fill all joined pairs with a random tile
	''' </summary>
	''' <param name="rnd">Random</param>
	''' <returns>True if all tiles are placed, or false if some tiles could not be placed</returns>
	Private Function FillRandomTiles(ByVal rnd As Random) As Boolean
		' create a list of pairs with a joined status and fill the list with random numbers
		Dim list As New List(Of Pair)
		For Each p As Pair In Pairs
			If p.Status = PairStatus.Joined Then
				p.RandomNumber = rnd.Next
				list.Add(p)
			End If
		Next
		list.Sort()

		' A full tiling has as many joined pairs as there are combinations, so success means every
		' combination got exactly one pair.
		For d1 As Integer = 0 To Max
			For d2 As Integer = d1 To Max
				' search for a random direction
				' remove pairs after filling from the list to avoid infinite filling
				Dim i As Integer
				For i = list.Count - 1 To 0 Step -1
					' The orientation is picked by coin flip for each pair tried, so the same
					' digits can land either way round.
					If rnd.Next(2) = 0 Then
						' x, y order
						If list(i).PlacedValues(d1, d2) Then
							list.RemoveAt(i)
							' Setting i to -2 ends the loop after a placement, because Next then
							' steps it to -3. So i only ends at -1 when every pair refused this
							' combination, or when the list was empty.
							i = -2
						End If
					Else
						' y, x order
						If list(i).PlacedValues(d2, d1) Then
							list.RemoveAt(i)
							i = -2
						End If
					End If
				Next
				' fail if no pair could take this tile
				If i = -1 Then Return False
			Next
		Next
		Return True
	End Function

	''' <summary>
	''' Generate connected cell pairs with separator routine
	''' </summary>
	''' <param name="rt">Node to add</param>
	''' <param name="done">True if generation is complete</param>
	Private Sub RecurseGen(ByVal rt As Node, ByRef done As Boolean)

		Dim c As Node, result As Cell

		' if all cells are removed, the root is the next node
		' branch is complete and done should be set to true
		If rt.NextNode.IsRoot Then
			done = True
			Return
		End If

		' check all cells for the minimum number of available pairs
		result = rt.NextNode
		c = result.NextNode
		While Not c.IsRoot
			If c.AvailablePairs < result.AvailablePairs Then
				' found a lower number of available pairs
				result = c
			ElseIf c.AvailablePairs = result.AvailablePairs And c.RandomNumber < result.RandomNumber Then
				' found an equal number of available pairs, but with a lower random number
				result = c
			End If
			c = c.NextNode
		End While

		' try all open neighbours
		For Each p In result.Peers
			With p.Pair
				' On success the covers are left in place, because the joined pairs are what
				' FillRandomTiles fills.
				If .Status = PairStatus.Unknown Then
					' cover this slot
					.GenCover()
					' recurse to next level
					RecurseGen(rt, done)
					' stop the loop if solution is found
					If done Then Return
					' the pair is not part of a solution, undo the cover
					.GenUncover()
				End If
			End With
		Next
	End Sub


	' Draw a simple puzzle
	Private Function GetDiagram(ByVal detailed As Boolean) As String
		Dim dots As String
		Dim cs As String
		Dim r As String = "."
		' The border is 4 * Width - 1 dashes wide: three characters per cell plus one separator
		' between cells. Width 8 gives 31.
		For x As Integer = 1 To Width
			r &= "---"
			If x < Width Then
				r &= "-"
			End If
		Next
		r &= "."

		dots = "   "
		cs = " "
		' Only the detailed diagram marks Unknown borders. The plain one draws them blank, so
		' undecided borders look like joined ones.
		If detailed Then
			dots = "···"
			cs = ":"
		End If
		For y As Integer = 0 To Height - 1
			If y > 0 Then
				r &= vbCrLf & "|"
				For x As Integer = 0 To Width - 1
					Select Case VerticalPairs(y - 1, x).Status
						Case PairStatus.Unknown : r &= dots
						Case PairStatus.Joined : r &= "   "
						Case PairStatus.Separated : r &= "---"
					End Select
					If x = Width - 1 Then
						r &= "|"
					Else
						r &= "+"
					End If
				Next
			End If
			r &= vbCrLf & "|"
			For x As Integer = 0 To Width - 1
				r &= " " & Me(x, y).Value & " "
				If x = Width - 1 Then
					r &= "|"
				Else
					Select Case HorizontalPairs(y, x).Status
						Case PairStatus.Unknown : r &= cs
						Case PairStatus.Joined : r &= " "
						Case PairStatus.Separated : r &= "|"
					End Select
				End If
			Next
		Next
		r &= vbCrLf & "'"
		For x As Integer = 1 To Width
			r &= "---"
			If x < Width Then
				r &= "-"
			End If
		Next
		r &= "'"
		Return r
	End Function
	Public ReadOnly Property DetailedDiagram() As String
		Get
			Return GetDiagram(True)
		End Get
	End Property
	Public ReadOnly Property Diagram() As String
		Get
			Return GetDiagram(False)
		End Get
	End Property
	Public ReadOnly Property DigitString() As String
		Get
			Dim r As String = ""
			For Each c As Cell In Cells
				' This writes one character per cell, row by row, since digits never exceed 9.
				r &= c.Value.ToString
			Next
			Return r
		End Get
	End Property
	Public ReadOnly Property ProgressString() As String
		Get
			Dim r As String = ""
			For Each c As Cell In Cells
				r &= c.ProgressChar
			Next
			Return r
		End Get
	End Property

	Public Sub ClearHint()
		' clears the HintSet for cells and pairs
		For Each c As Cell In Cells
			c.HintSet = HintTarget.None
		Next
		For Each p As Pair In Pairs
			p.HintSet = HintTarget.None
		Next
	End Sub
	Public Function GetHint() As String
		' Marks from the previous hint are cleared first. The checks then run from simplest to
		' hardest and return the first one that applies.
		ClearHint()
		For Each c As Cell In Cells
			If c.IsError Then
				Return "No hint available because the grid has errors"
			End If
		Next
		For Each c In ActiveCombis
			' if joincount is one and availablecount is more than one
			' -> duplicates
			If c.JoinCount = 1 AndAlso c.AvailableCount > 1 Then
				For Each p In c.Pairs
					If p.Status = PairStatus.Unknown Then
						p.HintSet = HintTarget.Removed
					End If
				Next
				Return "Duplicates: Combination " & c.Pairs(0).ValueText & " already isolated"
			End If
		Next
		For Each c As Cell In Cells
			If c.IsUnsolvedSingle Then
				' find the connected cells and mark them
				c.HintSet = HintTarget.Source
				For Each p In c.Peers
					If p.Pair.Status = PairStatus.Unknown Then
						p.Cell.HintSet = HintTarget.Peer
					End If
				Next
				Return "Naked single: " & c.Name & " must be used in tile " & c.UnsolvedSingleName
			End If
		Next
		' check hidden singles
		For Each c In ActiveCombis
			' find a pair that is the only combi option
			Dim p = c.SinglePair
			If p IsNot Nothing Then
				p.Cells(0).HintSet = HintTarget.Source
				p.Cells(1).HintSet = HintTarget.Source
				Return "Hidden single: Combination " & p.ValueText & " only possible in " & p.Name
			End If
		Next
		' check lock for cell
		Dim locked As Integer
		Dim lockedpair As Boolean
		For Each c As Cell In Cells
			locked = c.LockedFor
			If locked >= 0 Then
				' if locked then get join for the value
				lockedpair = False
				For Each p In Pairs
					If p.Value = locked And p.Status <> PairStatus.Separated Then
						If Not p.Contains(c) Then
							lockedpair = True
							p.HintSet = HintTarget.Removed
						End If
					End If
				Next
				If lockedpair Then
					c.HintSet = HintTarget.Source
					For Each p In c.Peers
						If p.Pair.Value = locked Then
							p.Cell.HintSet = HintTarget.Peer
						End If
					Next
					Return "Locked cell: " & c.Name & " must be used in a " & c.LockedForText & " tile"
				End If
			End If
		Next
		For Each c As Cell In Cells
			If Not c.IsJoined Then
				For Each p_target In c.Peers
					If p_target.Pair.Status = PairStatus.Unknown Then
						Dim claimed As Integer = 0
						Dim other As Boolean = False
						For Each p_test In c.Peers
							If p_test.Pair.Status = PairStatus.Unknown Then
								If p_test.Pair.Value = p_target.Pair.Value Then
									claimed = claimed + 1
								Else
									other = True
								End If
							End If
						Next
						' When every remaining placement of this combination touches c, the tile
						' must use c, so the other Unknown pairs of c go. The other flag requires
						' at least one such pair, otherwise there is nothing to report.
						If claimed = p_target.Pair.Combi.AvailableCount And other Then
							c.HintSet = HintTarget.Source
							For Each p_mark In c.Peers
								If p_mark.Pair.Status = PairStatus.Unknown Then
									If p_mark.Pair.Value = p_target.Pair.Value Then
										p_mark.Cell.HintSet = HintTarget.Peer
									Else
										p_mark.Pair.HintSet = HintTarget.Removed
									End If
								End If
							Next
							Return "Claimed cell: " & c.Name & " must be used in a " & p_target.Pair.ValueText & " tile"
						End If
					End If
				Next
			End If
		Next

		' check corners
		For Each c In Cells
			If c.IsCorneredTopLeft Then
				' top left
				If c.CellRightDown.IsCorneredBottomRight Then
					If Not c.CellRight.IsCorneredTopRight Or Not c.CellDown.IsCorneredBottomLeft Then
						c.HintSet = HintTarget.Source
						c.CellRightDown.HintSet = HintTarget.Source
						c.CellRight.HintSet = HintTarget.Peer
						c.CellDown.HintSet = HintTarget.Peer
						Return "Square isolation: " & c.Name & " and " & c.CellRightDown.Name & " force an isolated square"
					End If
				End If
			ElseIf c.IsCorneredBottomLeft Then
				' bottom left
				If c.CellRightUp.IsCorneredTopRight Then
					If Not c.CellRight.IsCorneredBottomRight Or Not c.CellUp.IsCorneredTopLeft Then
						c.HintSet = HintTarget.Source
						c.CellRightUp.HintSet = HintTarget.Source
						c.CellRight.HintSet = HintTarget.Peer
						c.CellUp.HintSet = HintTarget.Peer
						Return "Square isolation: " & c.Name & " and " & c.CellRightUp.Name & " force an isolated square"
					End If
				End If
			End If
		Next

		' check if joining the pair leads to oddities
		For Each p In Pairs
			If p.Status = PairStatus.Unknown Then
				' start area flooding from each side of the pair
				For Each c In Cells
					c.FloodValue = 0
				Next
				' Marking both cells of the pair first keeps each flood on its own side, as if the
				' pair were joined.
				p.Cells(0).FloodValue = 1
				p.Cells(1).FloodValue = 1
				Dim areasize As Integer = p.Cells(0).GetFloodSize(2)
				' Tiles cover two cells, so an isolated region with an odd cell count cannot be
				' tiled and the pair cannot be joined.
				If (areasize And 1) = 0 Then
					' the first side is even, check the other side
					areasize = p.Cells(1).GetFloodSize(3)
				End If
				If (areasize And 1) = 1 Then
					' areasize is odd
					p.Cells(0).HintSet = HintTarget.Removed
					p.Cells(1).HintSet = HintTarget.Removed
					Return "Passage to Oddity: " & p.Name & " would create an odd-sized isolated region"
				End If
			End If
		Next
		For value As Integer = 0 To Max
			Dim c As Digit
			c = Digits(value)
			' These loop bounds visit each unordered cell pair once.
			For i1 As Integer = 0 To c.Cells.Count - 2
				Dim h1 As Integer
				h1 = c.Cells(i1).PeerHash
				If Hashes.Item(h1).Count = 2 Then
					For i2 As Integer = i1 + 1 To c.Cells.Count - 1
						If Not c.Cells(i2).CanBeLinkedTo(c.Cells(i1)) Then
							Dim h2 As Integer
							Dim h12 As Integer
							h2 = c.Cells(i2).PeerHash
							' The two cells hold the same digit and cannot form a tile together.
							' If their combined partner digits come to just two, those two
							' combinations must use these cells, so their pairs elsewhere are
							' removed.
							h12 = (h1 Or h2)
							If Hashes.Item(h12).Count = 2 And Hashes.Item(h2).Count = 2 Then
								' get the two combi's
								Dim r As Boolean = False
								' Each value in the hash is a partner digit, so digit 3 with
								' partner 5 reads Combis(35).
								For Each partner As Integer In Hashes.Item(h12).Values
									Dim c2 As Combi
									c2 = Combis(value * 10 + partner)
									For Each p As Pair In c2.Pairs
										If p.Status = PairStatus.Unknown Then
											If Not p.Contains(c.Cells(i1), c.Cells(i2)) Then
												p.HintSet = HintTarget.Removed
												r = True
											End If
										End If
									Next
								Next
								If r Then
									Dim combiText As String = ""
									For Each partner As Integer In Hashes.Item(h12).Values
										If combiText.Length > 0 Then
											combiText &= ","
										End If
										' Concatenating the digits, value 3 and partner 5 give
										' "{35}".
										combiText &= "{" & value & partner & "}"
									Next
									c.Cells(i1).HintSet = HintTarget.Source
									c.Cells(i2).HintSet = HintTarget.Source
									For Each p As Peer In c.Cells(i1).Peers
										If p.Pair.Status = PairStatus.Unknown Then
											p.Cell.HintSet = HintTarget.Peer
										End If
									Next
									For Each p As Peer In c.Cells(i2).Peers
										If p.Pair.Status = PairStatus.Unknown Then
											p.Cell.HintSet = HintTarget.Peer
										End If
									Next
									Return "Locked pair: " & c.Cells(i1).Name & "," & c.Cells(i2).Name & " allow only " & combiText
								End If
							End If
						End If
					Next
				End If
			Next
		Next
		For value As Integer = 0 To Max
			Dim c As Digit
			c = Digits(value)
			' This applies the same rule to three cells that cannot link with each other and have
			' exactly three partner digits among them. Each cell must also have more than one
			' option on its own.
			For i1 As Integer = 0 To c.Cells.Count - 3
				Dim h1 As Integer
				h1 = c.Cells(i1).PeerHash
				If Hashes.Item(h1).Count > 1 And Hashes.Item(h1).Count <= 3 Then
					For i2 As Integer = i1 + 1 To c.Cells.Count - 2
						If Not c.Cells(i2).CanBeLinkedTo(c.Cells(i1)) Then
							Dim h2 As Integer
							Dim h12 As Integer
							h2 = c.Cells(i2).PeerHash
							h12 = (h1 Or h2)
							If Hashes.Item(h12).Count <= 3 And Hashes.Item(h2).Count > 1 Then
								For i3 As Integer = i2 + 1 To c.Cells.Count - 1
									If Not c.Cells(i3).CanBeLinkedTo(c.Cells(i1)) And
									   Not c.Cells(i3).CanBeLinkedTo(c.Cells(i2)) Then
										Dim h3 As Integer
										Dim h123 As Integer
										h3 = c.Cells(i3).PeerHash
										h123 = (h12 Or h3)
										If Hashes.Item(h123).Count = 3 And Hashes.Item(h3).Count > 1 Then
											' get the combis
											Dim r As Boolean = False
											For Each partner As Integer In Hashes.Item(h123).Values
												Dim c2 As Combi
												c2 = Combis(value * 10 + partner)
												For Each p As Pair In c2.Pairs
													If p.Status = PairStatus.Unknown Then
														If Not p.Contains(c.Cells(i1), c.Cells(i2), c.Cells(i3)) Then
															p.HintSet = HintTarget.Removed
															r = True
														End If
													End If
												Next
											Next
											If r Then
												Dim combiText As String = ""
												For Each partner As Integer In Hashes.Item(h123).Values
													If combiText.Length > 0 Then
														combiText &= ","
													End If
													combiText &= "{" & value & partner & "}"
												Next
												c.Cells(i1).HintSet = HintTarget.Source
												c.Cells(i2).HintSet = HintTarget.Source
												c.Cells(i3).HintSet = HintTarget.Source
												For Each p As Peer In c.Cells(i1).Peers
													If p.Pair.Status = PairStatus.Unknown Then
														p.Cell.HintSet = HintTarget.Peer
													End If
												Next
												For Each p As Peer In c.Cells(i2).Peers
													If p.Pair.Status = PairStatus.Unknown Then
														p.Cell.HintSet = HintTarget.Peer
													End If
												Next
												For Each p As Peer In c.Cells(i3).Peers
													If p.Pair.Status = PairStatus.Unknown Then
														p.Cell.HintSet = HintTarget.Peer
													End If
												Next
												Return "Locked triple: " & c.Cells(i1).Name & "," & c.Cells(i2).Name & "," & c.Cells(i3).Name & " allow only " & combiText
											End If
										End If
									End If
								Next
							End If
						End If
					Next
				End If
			Next
		Next

		Return "No more hints"
	End Function

End Class
