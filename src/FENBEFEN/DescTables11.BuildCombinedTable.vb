' Reshapes one input cluster block into a set of output tables, held as the levels of the returned
' Options. The number of levels is set from SummaryContents first. Then either one single-column
' or single-row table is built per column-and-layer pair, or one table is built per column or
' layer, with its axes placed by the legend, title and x-axis location settings. Input cells keep
' rows and layers interleaved in the first index, so every copy loop walks that index with a
' stride of LayerCount or a running counter. Some layouts hand the cell copying to the CopyGrid
' and CopyCells helpers of this class.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Reporting

Namespace FENBEFEN
Partial Public NotInheritable Class DescTables11

	''' <summary>
	''' For DataAndStats the levels come out grouped by input column, with one level per layer
	''' inside each column group.
	''' </summary>
	Private Function BuildCombinedTable(ByVal Input As ClusterModel.Block, ByVal OutOpt As ClusterModel.OutputSpec) As ClusterModel.Options

		Dim g As ClusterModel.Options
		Dim iCount, iRow, iCol As Integer
		Dim i As Integer
		' Running level index for the DataAndStats branch; it starts at zero, so the first table
		' lands in level 1.
		Dim iRow2 As Integer
		Dim iLayer As Integer
		Dim iSource As Integer

		' Data gives one table per input column, Stats one per layer, DataAndStats one per
		' column-layer pair, and NotSet a single table. With 4 columns and 3 layers, DataAndStats
		' gives 12 levels.
		Select Case OutOpt.SummaryContents
			Case Enums._TableContents.NotSet
				g.MaxLevel = 1
			Case Enums._TableContents.Data
				g.MaxLevel = Input.ColumnCount
			Case Enums._TableContents.Stats
				'set up table information for output
				g.MaxLevel = Input.LayerCount
			Case Enums._TableContents.DataAndStats
				'set up table information for output
				g.MaxLevel = Input.ColumnCount * Input.LayerCount
		End Select

		' The levels must exist before the With blocks below write into them, so allocation comes
		' before both branches.
		g.Allocate(g.MaxLevel)

		If OutOpt.SummaryContents = Enums._TableContents.DataAndStats Then
			'both tables section
			'number of tables a row on output for both data and stats
			For iCol = 1 To Input.ColumnCount

				For iLayer = 1 To Input.LayerCount
					iRow2 = iRow2 + 1
					With g.Levels(iRow2)
						'assign row & col labels
						.Title = Input.LayerLabels(iLayer) & StringTable.GetString(325985) & Input.ColumnLabels(iCol)

						'assign col arrays (transposed)
						Select Case OutOpt.XAxisLocation
							' With the x-axis on rows, the table is a single column listing the
							' input rows under the layer's label; the Column case lays the same
							' values out as a single row.
							Case Enums._ItemLoc.Row
								.RowCount = Input.RowCount
								.Subtitle = Input.Subtitle
								.RowLabels = Input.RowLabels.Clone

								.ColumnCount = 1
								.Footer = ""
								ReDim .ColumnLabels(0 To 1)
								.ColumnLabels(1) = Input.LayerLabels(iLayer)

							Case Enums._ItemLoc.Column

								.ColumnCount = Input.RowCount
								.Footer = Input.Subtitle

								.ColumnLabels = Input.RowLabels.Clone

								.RowCount = 1
								.Subtitle = ""
								ReDim .RowLabels(0 To 1)
								.RowLabels(1) = Input.LayerLabels(iLayer)

						End Select

						' Index 0 in each dimension is left for headings, so data cells start at
						' 1.
						ReDim .Cells(0 To .RowCount, 0 To .ColumnCount)

						Select Case OutOpt.XAxisLocation
							Case Enums._ItemLoc.Row
								iRow = 0
								' Rows and layers share the first input index as
								' (row-1)*LayerCount+layer, so starting at iLayer and adding
								' LayerCount picks this layer's value for each row. With 3 layers
								' and layer 2, the sources are 2, 5 and 8.
								iSource = iLayer

								For r As Integer = 1 To Input.RowCount
									iRow = iRow + 1
									.Cells(iRow, 1) = Input.Cells(iSource, iCol).Clone
									iSource = iSource + Input.LayerCount
								Next
							Case Enums._ItemLoc.Column
								iRow = 0
								iSource = iLayer

								For r As Integer = 1 To Input.RowCount
									iRow = iRow + 1
									.Cells(1, iRow) = Input.Cells(iSource, iCol).Clone
									iSource = iSource + Input.LayerCount
								Next
						End Select


					End With
				Next
			Next

		Else
			'individual tables
			For i = 1 To g.MaxLevel
				With g.Levels(i)
					'assign row & col labels
					Select Case OutOpt.SummaryContents
						Case Enums._TableContents.NotSet
							.Title = Input.Title
						Case Enums._TableContents.Data
							.Title = Input.ColumnLabels(i)
						Case Enums._TableContents.Stats
							.Title = Input.LayerLabels(i)
					End Select

					' Each of the three selects maps one input axis (columns, layers, rows) onto
					' the output row, column or sub-row axis. If two of them map to the same
					' place, the later select overwrites the earlier counts, labels and text.
					Select Case OutOpt.LegendLocation
						Case Enums._ItemLoc.Row
							.RowCount = Input.ColumnCount
							.Subtitle = Input.Footer
							.RowLabels = Input.ColumnLabels.Clone
						Case Enums._ItemLoc.Column
							.ColumnCount = Input.ColumnCount
							.Footer = Input.Footer
							.ColumnLabels = Input.ColumnLabels.Clone
						Case Enums._ItemLoc.SubRow
							.LayerCount = Input.ColumnCount
							.Caption = Input.Footer
							.LayerLabels = Input.ColumnLabels.Clone
					End Select

					Select Case OutOpt.TitleLocation
						Case Enums._ItemLoc.Row
							.RowCount = Input.LayerCount
							.Subtitle = Input.Caption
							.RowLabels = Input.LayerLabels.Clone
						Case Enums._ItemLoc.Column
							.ColumnCount = Input.LayerCount
							.Footer = Input.Caption
							.ColumnLabels = Input.LayerLabels.Clone
						Case Enums._ItemLoc.SubRow
							.LayerCount = Input.LayerCount
							.Caption = Input.Caption
							.LayerLabels = Input.LayerLabels.Clone
					End Select

					Select Case OutOpt.XAxisLocation
						Case Enums._ItemLoc.Row
							.RowCount = Input.RowCount
							.Subtitle = Input.Subtitle
							.RowLabels = Input.RowLabels.Clone
						Case Enums._ItemLoc.Column
							.ColumnCount = Input.RowCount
							.Footer = Input.Subtitle
							.ColumnLabels = Input.RowLabels.Clone
						Case Enums._ItemLoc.SubRow
							.LayerCount = Input.RowCount
							.Caption = Input.Subtitle
							.LayerLabels = Input.RowLabels.Clone
					End Select

					' Without body contents the table collapses to one column, labelled by the
					' column or layer this level stands for; this replaces any column axis set
					' above.
					If OutOpt.BodyContents = Enums._TableContents.NotSet Then
						'assign col arrays (transposed)

						.ColumnCount = 1

						ReDim .ColumnLabels(0 To 1)
						.Footer = ""
						Select Case OutOpt.SummaryContents
							Case Enums._TableContents.Data
								.ColumnLabels(1) = Input.ColumnLabels(i)
							Case Enums._TableContents.Stats
								.ColumnLabels(1) = Input.LayerLabels(i)

						End Select
					End If
					' Sub-rows are stacked inside the row dimension, so the row bound is RowCount
					' times LayerCount, with at least one block when there are no sub-rows.
					ReDim .Cells(0 To .RowCount * MathHelper.Max(.LayerCount, 1), 0 To .ColumnCount)

					'the cell contents for individual tables sections
					Select Case OutOpt.SummaryContents
						Case Enums._TableContents.NotSet
							Select Case OutOpt.FooterContents
								Case Enums._TableContents.Data
									Select Case OutOpt.HeaderContents
										Case Enums._TableContents.Stats
											CopyGridBlockWise(.Cells, Input)
										Case Enums._TableContents.G1
											CopyGridRowWise(.Cells, Input)
									End Select

								Case Enums._TableContents.Stats
									Select Case OutOpt.HeaderContents
										Case Enums._TableContents.Data
											CopyGridColumnWise(.Cells, Input)
										Case Enums._TableContents.G1
											' The whole input grid is reused as is, with no
											' reordering.
											.Cells = Input.Cells.Clone
										Case Enums._TableContents.Stats
											'do nothing

									End Select
								Case Enums._TableContents.G1
									Select Case OutOpt.HeaderContents
										Case Enums._TableContents.Data
											CopyGridByRowStride(.Cells, Input)
										Case Enums._TableContents.Stats
											CopyGridByColumnStride(.Cells, Input)
									End Select
							End Select

						Case Enums._TableContents.Data
							Select Case OutOpt.FooterContents
								Case Enums._TableContents.NotSet
									Select Case OutOpt.HeaderContents
										Case Enums._TableContents.Stats
											' iCount walks input column i in interleaved order, so
											' it equals (iRow-1)*LayerCount+i2. With a Stats
											' header, layers go down the rows and input rows go
											' across; the G1 case below keeps rows down and layers
											' across.
											iCount = 0
											For iRow = 1 To Input.RowCount
												For i2 As Integer = 1 To Input.LayerCount
													iCount = iCount + 1
													.Cells(i2, iRow) = Input.Cells(iCount, i).Clone
												Next
											Next
										Case Enums._TableContents.G1
											iCount = 0
											For iRow = 1 To Input.RowCount
												For i2 As Integer = 1 To Input.LayerCount
													iCount = iCount + 1
													.Cells(iRow, i2) = Input.Cells(iCount, i).Clone
												Next
											Next
									End Select
								Case Enums._TableContents.Stats
									iCount = 0
									For iRow = 1 To Input.RowCount
										For i2 As Integer = 1 To Input.LayerCount
											iCount = iCount + 1
											' The interleaved order is kept unchanged, one value
											' per output row in a single column.
											.Cells(iCount, 1) = Input.Cells(iCount, i).Clone
										Next
									Next
								Case Enums._TableContents.G1

									iCount = 0
									For iCol = 1 To Input.RowCount
										' Values are regrouped layer by layer: input row r with
										' layer l goes to output row (l-1)*RowCount+r. With 2 rows
										' and 3 layers, inputs 1 to 6 land on rows 1, 3, 5, 2, 4
										' and 6.
										iRow = iCol
										For i2 As Integer = 1 To Input.LayerCount
											iCount = iCount + 1
											.Cells(iRow, 1) = Input.Cells(iCount, i).Clone
											iRow = iRow + Input.RowCount
										Next
									Next
								Case Enums._TableContents.Data
									'do nothing
							End Select

						Case Enums._TableContents.Stats
							Select Case OutOpt.FooterContents
								Case Enums._TableContents.NotSet
									Select Case OutOpt.HeaderContents
										Case Enums._TableContents.Data
											' Stats tables take layer i from the input; the footer
											' and header choices decide which helper fills the
											' grid.
											CopyGridFromColumn(i, .Cells, Input)
										Case Enums._TableContents.G1
											CopyGridFromRow(i, .Cells, Input)
										Case Enums._TableContents.Stats
									End Select
								Case Enums._TableContents.Data
									CopyCellsToArray(i, .Cells, Input)
								Case Enums._TableContents.G1
									CopyCellsByRow(i, .Cells, Input)
							End Select
					End Select

				End With
			Next
		End If

		' g is returned with every level filled by the branch that matched SummaryContents.
		BuildCombinedTable = g

	End Function
End Class
End Namespace
