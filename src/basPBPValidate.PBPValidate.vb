' Validates every screen of one screenset for the plan whose key is locqid, adding a header line
' and then one Fill_Warn_Array warning per problem to ErrorCollection. Screens flagged multiple
' share a dataset that is opened once per group and kept in de_public (ValidateMultipledataset,
' its where clause and its table), and they are read with the group's own variable collection.
' Other screens are read from ScreensetRecordSets against ScreensetVars. Both paths walk their
' variable collection in screen order and carry a cursor (firstmultiple, firstmultiplescreenctr)
' from one screen to the next, so variables must be ordered the same way as the screens. Section C
' then runs out-of-network and point-of-service category cross-checks, and section-wide special
' rules close the run.
Partial Module basPBPValidate

	Public Sub PBPValidate(ByVal locqid As String, ByVal screensetname As String, ByRef ErrorCollection As Collection)

		Dim cnt As Integer
		Dim x As Boolean
		Dim gaptype As String
		Dim section As String
		Dim tbr As DataRow
		Dim lastscreenname As String
		Dim firstmultiple As Integer
		Dim firstmultiplescreenctr As Integer
		Dim screenfound As Boolean
		Dim validateresponse As String
		Dim vars As Collection
		Dim prevgroupname As String
		Dim vstemp As String
		Dim tabledefine As String
		Dim pipevstemp As Integer
		Dim TierIDfieldname As String
		Dim PipeDelimVS() As String
		Dim POS_Subcats(4) As String
		Dim PipeInx As Integer
		Dim PipeVSindex As Integer = 0
		Dim OON_MC_Services As String = Nothing
		Dim OON_NMC_Services As String = Nothing
		Dim validate_pc_file As String = Nothing

		' Every runtime error jumps to ErrorHandler, which may show a message and then resumes at
		' the next statement, so one failing check does not stop the rest of the validation.
		' Blocks below switch to Resume Next locally and restore this handler afterwards.
		On Error GoTo ErrorHandler:

		' section sets the header wording here. It also decides which group checks and post-loop
		' checks run later: "D" and "C" get extra rules.
		section = GetSection(screensetname)

		' The header entry is added before any field warning, so it leads ErrorCollection. It
		' names the contract, then the plan id joined directly to the segment id.
		If section <> "RX" Then
			Fill_Warn_Array(ScreensetVars, Nothing, "Section " & section & ", " & "Contract  " & de_public.contract_id & ", Plan " & de_public.plan_id & de_public.segment_id, "", ErrorCollection, Nothing)
		Else
			Fill_Warn_Array(ScreensetVars, Nothing, "Medicare Rx Drug Section," & ", " & "Contract  " & de_public.contract_id & ", Plan " & de_public.plan_id & de_public.segment_id, "", ErrorCollection, Nothing)
		End If

		' These calls run before any value is read, so the checks below see whatever they write
		' into the Rx screenset data.
		If de_public.public_de_screensetname = "MRXSS000" Then '----------------------------------Element 281
			PrePopFromPreICL(de_public.public_screentitle, de_public.public_de_qid, de_public.public_de_dataconn, Nothing)
			CalculateDailyCopay(de_public.public_screentitle, frmdataentry)
			' The VBID pre-population and copay pass runs only when the first PBPMRX row holds "1"
			' in MRX_REDUCT_COST_YN. Appending Nothing turns a DBNull cell into text, so the
			' comparison does not fail on a null.
			If ScreensetRecordSets.Item("PBPMRX").zDataTable.rows(0).Item("MRX_REDUCT_COST_YN") & Nothing = "1" Then
				Prepop_VBID_RX(de_public.public_de_qid)
				CalculateDailyCopay_VBID(de_public.public_screentitle, de_public.public_de_qid, frmdataentry)
			End If
		End If

		' When the validation-side override table is PBPB14_2_VBID, its set, sql and table are
		' copied from the data-entry-side override values, so validation starts from the same
		' override context. Multiple VBID screens reset these fields per group below.
		If de_public.public_validate_de_overridetable = "PBPB14_2_VBID" Then
			de_public.public_validate_de_overridetable_set = de_public.public_de_overridetable_set
			de_public.public_validate_de_overridetable_sql = de_public.public_de_overridetable_sql
			de_public.public_validate_de_overridetable = de_public.public_de_overridetable
		End If

		' Enable rules are fired over the whole screenset before the loop that reads each
		' variable's disabled flag. Each multiple group fires them again for its own collection.
		FireAllScreenset_EnableRules(screensetname, ScreensetVars, ScreenVars, Nothing, Nothing)

		' Cursor into ScreensetVars for non-multiple screens; it only moves forward as screens are
		' consumed.
		firstmultiplescreenctr = 1
		' Screens are visited in order, and both variable cursors depend on that order matching
		' the order of the variables.
		For cnt = 1 To Screens.Count
			' A skipped screen drops the shared group dataset and clears lastscreenname. The next
			' multiple screen therefore always reopens its dataset, even if it belongs to the
			' group seen before the skip.
			If Screens.Item(cnt).skipme Then
				On Error Resume Next
				lastscreenname = Nothing
				If Not de_public.ValidateMultipledataset Is Nothing Then
					de_public.ValidateMultipledataset.Dispose()
				End If
				de_public.ValidateMultipledatasetWhere = Nothing
				de_public.ValidateMultipledatasetPcfile = Nothing
				de_public.UseValidateMultipleRecordset = False
				vars = Nothing
				On Error GoTo ErrorHandler:
			Else
				' Multiple screens of one group share one dataset and one variable collection. The
				' dataset is reopened only when this screen starts a new group.
				If Screens.Item(cnt).multiple Then
					' A reload happens when the group name or the group's SQL changes, and setd5b
					' always reloads. Example: screens in groups g1, g1, g2 reload on the first
					' and third only. Because lastscreenname starts as Nothing, the first multiple
					' screen always reloads.
					If lastscreenname <> Screens.Item(cnt).group_screenname Or prevgroupname <> Screens.Item(cnt).screensql Or Screens.Item(cnt).screenname = "setd5b" Then
						On Error Resume Next
						If Not de_public.ValidateMultipledataset Is Nothing Then
							de_public.ValidateMultipledataset.Dispose()
						End If
						de_public.ValidateMultipledatasetWhere = Nothing
						de_public.ValidateMultipledatasetPcfile = Nothing
						vars = Nothing
						On Error GoTo ErrorHandler:
						' From here the shared dataset is in use, flagged by
						' UseValidateMultipleRecordset, until a skipped or non-multiple screen, or
						' the final cleanup, clears it.
						de_public.UseValidateMultipleRecordset = True
						de_public.ValidateMultipledataset = New DataSet
						' SQL containing VBID in any case (tested through UCase) is opened on the
						' VBID connection, and the validation override fields are reset to this
						' screen's table. All other SQL uses the main data connection.
						If UCase(Screens.Item(cnt).screensql).Contains("VBID") Then
							de_public.public_validate_de_overridetable_set = ""
							de_public.public_validate_de_overridetable_sql = ""
							de_public.public_validate_de_overridetable = Screens.Item(cnt).tablename

							' Only PBPB14_2_VBID gets an override set naming both PBPB14_2_VBID
							' and PBPB14_3_VBID, plus the screen SQL. The VBID fallback lookup
							' below receives these values.
							If Screens.Item(cnt).tablename = "PBPB14_2_VBID" Then
								de_public.public_validate_de_overridetable_set = "PBPB14_2_VBID;PBPB14_3_VBID"
								de_public.public_validate_de_overridetable_sql = Screens.Item(cnt).screensql
							End If

							de_public.ValidateMultipledataset = OpenRecordset(Screens.Item(cnt).screensql, de_public.public_de_vbidconn, Nothing)
						Else
							de_public.ValidateMultipledataset = OpenRecordset(Screens.Item(cnt).screensql, de_public.public_de_dataconn, Nothing)
						End If
						' Stored for the next screen's reload test, along with the where clause
						' and table used later to save disabled fields.
						prevgroupname = Screens.Item(cnt).screensql
						de_public.ValidateMultipledatasetWhere = Screens.Item(cnt).where
						de_public.ValidateMultipledatasetPcfile = Screens.Item(cnt).tablename
						' A new group starts reading its variable collection from the first item.
						firstmultiple = 1
						vars = New Collection
						' The New Collection is replaced at once by the group's multiplevariables,
						' so the loop below reads and stamps the group's own variable items.
						vars = ScreensetVarsMultiple.Item(Screens.Item(cnt).group_screenname).multiplevariables
						FireAllScreenset_EnableRules(screensetname, vars, ScreenVars, Screens.Item(cnt).group_screenname, Screens.Item(cnt).title)
					End If
					' The loop reads the group's variables from the cursor onward while they
					' belong to this screen. Exit For at the first variable of another screen
					' leaves pipevstemp on it. Example: with screens A, A, B, B in the collection,
					' screen A covers items 1 and 2 and stops at 3, which becomes firstmultiple
					' for screen B.
					vstemp = Screens.Item(cnt).screenname
					For pipevstemp = firstmultiple To vars.Count
						If vars.Item(pipevstemp).screenname <> vstemp Then Exit For
						' Each variable is stamped with the current screen id. The tier messages
						' later look up the screen title through this id.
						vars.Item(pipevstemp).id = Screens.Item(cnt).id
						' A read below can raise an error, for example for a column the dataset
						' lacks. Under Resume Next the failing assignment is simply skipped.
						On Error Resume Next
						If screensetname = "MRXSS000" Then
							If vars.Item(pipevstemp).fieldname_display <> vars.Item(pipevstemp).fieldname And vars.Item(pipevstemp).fieldname_display <> Nothing Then
								validateresponse = Nothing
								' The tier type code is chosen from the id: "_GAP" gives "3",
								' otherwise "_ICL" gives "1", otherwise "_OOP" gives "2", and
								' anything else gives "0". The first match in that order wins.
								If InStr(vars.Item(pipevstemp).id, "_GAP") > 0 Then
									gaptype = "3"
								Else
									If InStr(vars.Item(pipevstemp).id, "_ICL") > 0 Then
										gaptype = "1"
									Else
										If InStr(vars.Item(pipevstemp).id, "_OOP") > 0 Then
											gaptype = "2"
										Else
											gaptype = "0"
										End If
									End If
								End If
								' GetSaveTierIDwhere derives a tier index from the display field
								' name, and that index is matched against the tier id column
								' below.
								PipeVSindex = GetSaveTierIDwhere(vars.Item(pipevstemp).fieldname_display)
								' The table name picks which tier id and tier type columns are
								' searched: PBPMRX_T tables use the MRX_TIER pair, and PBPMRX_P
								' tables use the post-tier pair.
								If de_public.ValidateMultipledatasetPcfile.Contains("PBPMRX_T") Then
									TierIDfieldname = "MRX_TIER_ID"
									tabledefine = "MRX_TIER_TYPE_ID"
								ElseIf de_public.ValidateMultipledatasetPcfile.Contains("PBPMRX_P") Then
									TierIDfieldname = "MRX_TIER_POST_ID"
									tabledefine = "MRX_TIER_POST_TYPE_ID"
								End If
								' Linear search of the group rows for the row whose tier id equals
								' the index and whose tier type equals gaptype; the first match
								' supplies the value. If no row matches, validateresponse stays
								' Nothing and the field counts as unanswered. Example: index 2
								' with gaptype "1" selects the row with tier id 2 and type 1.
								If de_public.ValidateMultipledataset.Tables("BASE").Rows.Count > 0 Then
									For PipeInx = 0 To de_public.ValidateMultipledataset.Tables("BASE").Rows.Count - 1
										If Val(PipeVSindex) = de_public.ValidateMultipledataset.Tables("BASE").Rows(PipeInx).Item(TierIDfieldname) And gaptype = de_public.ValidateMultipledataset.Tables("BASE").Rows(PipeInx).Item(tabledefine) Then
											validateresponse = de_public.ValidateMultipledataset.Tables("BASE").Rows(PipeInx).Item(vars.Item(pipevstemp).fieldname) & Nothing
											Exit For
										End If
									Next
								End If
							Else
								' Fields whose display name equals the stored name, or that have
								' no display name, are read from the first group row.
								validateresponse = de_public.ValidateMultipledataset.Tables("BASE").Rows(0).Item(vars.Item(pipevstemp).fieldname) & Nothing
							End If
						Else
							' "zed" is a marker. If reading the column below raises an error,
							' Resume Next skips the assignment, the marker survives, and this
							' signals that the field is not in the group dataset. A DBNull cell
							' becomes text instead and clears the marker.
							validateresponse = "zed"
							validateresponse = de_public.ValidateMultipledataset.Tables("BASE").Rows(0).Item(vars.Item(pipevstemp).fieldname) & Nothing
							If validateresponse = "zed" Then
								' Fallback for fields outside the group dataset. First the VBID
								' override tables set up for this group are tried, then the
								' field's own table from MasterVarcollection with this screen's
								' where clause. If both calls return False, the value is treated
								' as empty.
								If Not Equation_GetVAR_VALUE_VBID(validateresponse, vars.Item(pipevstemp).fieldname, de_public.public_validate_de_overridetable_set, de_public.public_validate_de_overridetable_sql, de_public.public_validate_de_overridetable) Then
									If Not Equation_OutofOrder_GetVAR_VALUE_VBID(validateresponse, MasterVarcollection.Item(vars.Item(pipevstemp).fieldname).pcfile, vars.Item(pipevstemp).fieldname, Screens.Item(cnt).where, Screens.Item(cnt).tablename) Then
										validateresponse = ""
									End If
								End If
							End If
						End If
						On Error GoTo ErrorHandler:
						' A disabled field that still holds a value is passed to
						' SaveSQLToDatabase, or to SaveSQLToDatabaseRaw for Rx tier fields.
						' Disabled fields skip the forbidden-character and required checks, but
						' the numeric and notes checks further down still apply.
						If vars.Item(pipevstemp).disabled = True Then
							If validateresponse <> Nothing Then
								On Error Resume Next
								If screensetname = "MRXSS000" Then
									If vars.Item(pipevstemp).fieldname_display <> vars.Item(pipevstemp).fieldname And vars.Item(pipevstemp).fieldname_display <> Nothing Then
										' Fields flagged svreadonly are never saved.
										If vars.Item(pipevstemp).svreadonly = True Then
										Else
											' For VBID tier tables the tier column and tier value
											' are joined with " and ... = ". For other tables
											' custom_tier_where is appended with no separator, so
											' it must carry its own leading condition text.
											If de_public.ValidateMultipledatasetPcfile.Contains("VBID") Then
												SaveSQLToDatabaseRaw(de_public.ValidateMultipledatasetPcfile, de_public.ValidateMultipledatasetWhere & " and " & vars.Item(pipevstemp).custom_tier_where_id_fieldname & " = " & vars.Item(pipevstemp).custom_tier_where, vars.Item(pipevstemp).fieldname, Nothing)
											Else
												SaveSQLToDatabaseRaw(de_public.ValidateMultipledatasetPcfile, de_public.ValidateMultipledatasetWhere & vars.Item(pipevstemp).custom_tier_where, vars.Item(pipevstemp).fieldname, Nothing)
											End If
										End If
									End If
								Else
									If vars.Item(pipevstemp).svreadonly = True Then
									Else
										If de_public.ValidateMultipledatasetPcfile.Contains("VBID") Then
											Dim savetbl As String = MasterVarcollection.Item(vars.Item(pipevstemp).fieldname).pcfile
											' Fields of screens b14_c_b13, b14_c_b14 and b14_c_b15
											' in a PBPB14_2_VBID group are saved to PBPB14_3_VBID
											' instead of the field's master table.
											If de_public.ValidateMultipledatasetPcfile = "PBPB14_2_VBID" And (vars.Item(pipevstemp).screenname = "b14_c_b13" Or vars.Item(pipevstemp).screenname = "b14_c_b14" Or vars.Item(pipevstemp).screenname = "b14_c_b15") Then
												savetbl = "PBPB14_3_VBID"
											End If
											' The field's own VBID table is used when it differs
											' from the group table. Otherwise, and for non-VBID
											' master tables, the group table and where clause are
											' used.
											If de_public.ValidateMultipledatasetPcfile <> savetbl And savetbl.Contains("VBID") Then
												SaveSQLToDatabase(savetbl, de_public.ValidateMultipledatasetWhere, vars.Item(pipevstemp).fieldname, Nothing)
											Else
												SaveSQLToDatabase(de_public.ValidateMultipledatasetPcfile, de_public.ValidateMultipledatasetWhere, vars.Item(pipevstemp).fieldname, Nothing)
											End If
										Else
											SaveSQLToDatabase(de_public.ValidateMultipledatasetPcfile, de_public.ValidateMultipledatasetWhere, vars.Item(pipevstemp).fieldname, Nothing)
										End If
									End If
								End If
								On Error GoTo ErrorHandler:
							End If
						Else
							' Edit types 30 and 18 reject any value containing ';', '<' or '>'.
							If vars.Item(pipevstemp).edittype = "30" Or vars.Item(pipevstemp).edittype = "18" Then
								If InStr(validateresponse, ";") > 0 Or InStr(validateresponse, "<") > 0 Or InStr(validateresponse, ">") > 0 Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "The following characters are not allowed in this field: ; < >", errormsgtype, ErrorCollection, Nothing)
								End If
							End If
							' In the Rx screenset, non-optional tier-specific fields need a value;
							' these are fields whose display name differs from the stored name, or
							' that have a tier where clause. VB compares Nothing as an empty
							' string, so both "" and Nothing count as missing.
							If screensetname = "MRXSS000" And validateresponse = Nothing And vars.Item(pipevstemp).isoptional = False And ((vars.Item(pipevstemp).fieldname_display <> vars.Item(pipevstemp).fieldname And vars.Item(pipevstemp).fieldname_display <> Nothing) Or vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing) Then
								' No warning is raised for a read-only display field (one whose
								' name contains _RO_) on the rxbas9a, vbidrxb6 or vbidrxb7
								' screens.
								If (InStr(vars.Item(pipevstemp).id, "rxbas9a") > 0 Or InStr(vars.Item(pipevstemp).id, "vbidrxb6") > 0 Or InStr(vars.Item(pipevstemp).id, "vbidrxb7") > 0) And InStr(vars.Item(pipevstemp).fieldname_display, "_RO_") > 0 Then
								Else
									If vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing Then
										' The message context strips quotes from the tier where
										' value and adds the screen title, found through the id
										' stamped on the display-name variable. Example:
										' CUSTOM_TIER_WHERE "'2'" gives "Tier 2 - " followed by
										' that title.
										Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname_display, "Response required.", errormsgtype, ErrorCollection, "Tier " & Replace(vars.Item(pipevstemp).CUSTOM_TIER_WHERE, "'", "", 1, -1, vbBinaryCompare) & " - " & Screens.Item(vars.Item(vars.Item(pipevstemp).fieldname_display).id).title)
									Else
										Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname_display, "Response required.", errormsgtype, ErrorCollection, Nothing)
									End If
								End If
							ElseIf screensetname = "WKSHTB19" And validateresponse = Nothing And vars.Item(pipevstemp).isoptional = False And vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing Then
								' Worksheet B19 fields with a where value report against the
								' stored field name, with a "Group" context built the same way as
								' the Rx tier context.
								Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Response required.", errormsgtype, ErrorCollection, "Group " & Replace(vars.Item(pipevstemp).CUSTOM_TIER_WHERE, "'", "", 1, -1, vbBinaryCompare) & " - " & Screens.Item(vars.Item(vars.Item(pipevstemp).fieldname_display).id).title)
							ElseIf validateresponse = Nothing And vars.Item(pipevstemp).isoptional = False Then
								Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Response required.", errormsgtype, ErrorCollection, Nothing)
							End If
						End If
						' The numeric check uses the edit type from MasterVarcollection, not from
						' the group variable, and runs whether or not the field is disabled. An
						' empty value is judged by IsCleanNumeric like any other.
						If MasterVarcollection.Item(vars.Item(pipevstemp).fieldname).edittype = 7 Then
							If IsCleanNumeric(validateresponse) = False Then
								' The tier context and the _RO_ exemption follow the same rules as
								' the required-response check above.
								If screensetname = "MRXSS000" And ((vars.Item(pipevstemp).fieldname_display <> vars.Item(pipevstemp).fieldname And vars.Item(pipevstemp).fieldname_display <> Nothing) Or vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing) Then
									If (InStr(vars.Item(pipevstemp).id, "rxbas9a") > 0 Or InStr(vars.Item(pipevstemp).id, "vbidrxb6") > 0 Or InStr(vars.Item(pipevstemp).id, "vbidrxb7") > 0) And InStr(vars.Item(pipevstemp).fieldname_display, "_RO_") > 0 Then
									Else
										If vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing Then
											Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname_display, "Numeric fields cannot contain non numeric characters.", errormsgtype, ErrorCollection, "Tier " & Replace(vars.Item(pipevstemp).CUSTOM_TIER_WHERE, "'", "", 1, -1, vbBinaryCompare) & " - " & Screens.Item(vars.Item(vars.Item(pipevstemp).fieldname_display).id).title)
										Else
											Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname_display, "Numeric fields cannot contain non numeric characters.", errormsgtype, ErrorCollection, Nothing)
										End If
									End If
								ElseIf screensetname = "WKSHTB19" And vars.Item(pipevstemp).CUSTOM_TIER_WHERE <> Nothing Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Numeric fields cannot contain non numeric characters.", errormsgtype, ErrorCollection, "Group " & Replace(vars.Item(pipevstemp).CUSTOM_TIER_WHERE, "'", "", 1, -1, vbBinaryCompare) & " - " & Screens.Item(vars.Item(vars.Item(pipevstemp).fieldname_display).id).title)
								Else
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Numeric fields cannot contain non numeric characters.", errormsgtype, ErrorCollection, Nothing)
								End If
							End If
						End If
						' Fields that may need notes are checked against their screen's notes
						' field. The exception is PBP_B14C_THP_MSG_PERIOD, whose notes live in
						' PBP_B14C_NOTES_THMG.
						If vars.Item(pipevstemp).may_require_notes Then
							If vars.Item(pipevstemp).fieldname = "PBP_B14C_THP_MSG_PERIOD" Then
								CheckItem_for_Notes(vars.Item(pipevstemp).fieldname,
												  "PBP_B14C_NOTES_THMG", vars.Item(pipevstemp).edittype, vars.Item(pipevstemp).fielddata, vars.Item(pipevstemp).fieldvalue, ErrorCollection, vars)
							Else
								CheckItem_for_Notes(vars.Item(pipevstemp).fieldname,
											   Screens.Item(cnt).notes_fieldname, vars.Item(pipevstemp).edittype, vars.Item(pipevstemp).fielddata, vars.Item(pipevstemp).fieldvalue, ErrorCollection, vars)
							End If
						End If

						' Notes values are re-read with GetValidateValue rather than taken from
						' validateresponse. A non-empty note must pass IsAlphaNum, that is,
						' contain at least one letter or digit.
						If vars.Item(pipevstemp).notes Then
							Dim NotesField As String = ""
							NotesField = GetValidateValue(vars.Item(pipevstemp).fieldname) & Nothing
							If NotesField <> Nothing And IsAlphaNum(NotesField) = False Then
								Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Notes must contain at least one a-z, A-Z or 0-9 character. Please enter a more descriptive note.", errormsgtype, ErrorCollection, Nothing)
							End If
							' Length limits are tested in this order: MRX_NOTES gets 225
							' characters counted with all spaces removed; names containing both
							' B14C and NOTES get 1000; names containing both B19 and NOTES get
							' 2000; anything else gets 3000 after trimming. Example: a field named
							' PBP_B19_NOTES_1 gets the 2000 limit.
							If vars.Item(pipevstemp).fieldname = "MRX_NOTES" Then
								If Len(Replace(Trim(GetValidateValue(vars.Item(pipevstemp).fieldname)), " ", Nothing)) > 225 Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for Rx note fields.  The notes entry must be 225 characters or less.", errormsgtype, ErrorCollection, Nothing)
								End If
							ElseIf InStr(vars.Item(pipevstemp).fieldname, "B14C") > 0 And InStr(vars.Item(pipevstemp).fieldname, "NOTES") > 0 Then
								If Len(Trim(GetValidateValue(vars.Item(pipevstemp).fieldname))) > 1000 Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for note fields.  The notes entry must be 1000 characters or less.", errormsgtype, ErrorCollection, Nothing)
								End If
							ElseIf InStr(vars.Item(pipevstemp).fieldname, "B19") > 0 And InStr(vars.Item(pipevstemp).fieldname, "NOTES") > 0 Then
								If Len(Trim(GetValidateValue(vars.Item(pipevstemp).fieldname))) > 2000 Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for note fields.  The notes entry must be 2000 characters or less.", errormsgtype, ErrorCollection, Nothing)
								End If
							Else
								If Len(Trim(GetValidateValue(vars.Item(pipevstemp).fieldname))) > 3000 Then
									Fill_Warn_Array(vars, vars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for note fields.  The notes entry must be 3000 characters or less.", errormsgtype, ErrorCollection, Nothing)
								End If
							End If
						End If
					Next
					' The group name and the cursor are kept so the next screen can tell whether
					' it continues this group and where its variables start.
					lastscreenname = Screens.Item(cnt).group_screenname
					firstmultiple = pipevstemp
					' x marks the last screen of a group: either the next screen is in another
					' group, or there is no next screen.
					If cnt < Screens.Count Then
						If Screens.Item(cnt + 1).group_screenname <> lastscreenname Then x = True
					Else
						x = True
					End If
					' Group-level rules run once per group, after its last screen, with the
					' group's variables. In section D the rule is chosen by upper-cased table
					' name, testing STEP, then PBPD_OPT, then PBPD_OON. In section C,
					' ValidateC_Multiples runs.
					If x Then
						If section = "D" Then
							If InStr(UCase(Screens.Item(cnt).tablename), "STEP") > 0 Then
								PBPValidateSectionSpecial(Screens.Item(cnt).tablename, locqid, vars, section, ErrorCollection)
							Else
								If InStr(UCase(Screens.Item(cnt).tablename), "PBPD_OPT") > 0 Then
									ValidateD_OptSupp(vars, ErrorCollection, locqid)
								Else
									If InStr(UCase(Screens.Item(cnt).tablename), "PBPD_OON") > 0 Then
										ValidateD_OONOptSupp(vars, ErrorCollection, Screens.Item(cnt).group_screenname)
									End If
								End If
							End If
						ElseIf section = "C" Then
							' ValidateC_Multiples is the only call given OON_MC_Services,
							' OON_NMC_Services and POS_Subcats, which the section C checks after
							' the loop compare against. POS_Subcats is an array, so any elements
							' it sets are visible here.
							ValidateC_Multiples(vars, ErrorCollection, Screens.Item(cnt).group_screenname, OON_MC_Services, OON_NMC_Services, POS_Subcats)
						End If
						' Reset so the end of the next group is detected afresh.
						x = False
					End If
				Else
					' A non-multiple screen ends any group. The shared dataset is disposed and the
					' group state cleared with errors ignored, and lastscreenname is cleared so a
					' later multiple screen reloads.
					On Error Resume Next
					lastscreenname = Nothing
					If Not de_public.ValidateMultipledataset Is Nothing Then
						de_public.ValidateMultipledataset.Dispose()
					End If
					de_public.ValidateMultipledatasetWhere = ""
					de_public.ValidateMultipledatasetPcfile = ""
					de_public.UseValidateMultipleRecordset = False
					vars = Nothing
					On Error GoTo ErrorHandler:
					vstemp = Screens.Item(cnt).screenname
					screenfound = False
					' defbase1, sheeta2 and sheeta5 are not validated field by field. For them
					' pipevstemp keeps its last value, and that value becomes the cursor.
					If vstemp <> "defbase1" And vstemp <> "sheeta2" And vstemp <> "sheeta5" Then
						' Scan from the cursor: variables before this screen's first one are
						' passed over, the run with this screen name is validated, and the first
						' variable after the run ends the scan.
						For pipevstemp = firstmultiplescreenctr To ScreensetVars.Count
							' The id is written before the screen test, so the variable that ends
							' the run is also stamped. It is stamped again when its own screen
							' comes up.
							ScreensetVars.Item(pipevstemp).id = Screens.Item(cnt).id
							If ScreensetVars.Item(pipevstemp).screenname = vstemp Then
								screenfound = True
							Else
								If screenfound Then Exit For
							End If
							' If the end is reached without finding the screen, the cursor is put
							' back where the scan began, so later screens still find their
							' variables. Example: with the cursor at 5 and no match up to the last
							' item, pipevstemp returns to 5.
							If pipevstemp = ScreensetVars.Count And Not screenfound Then
								pipevstemp = firstmultiplescreenctr
								Exit For
							End If
							If screenfound Then
								On Error Resume Next
								' PBP_D_OPT_SUP_LIST_LBL is always treated as empty.
								If ScreensetVars.Item(pipevstemp).fieldname = "PBP_D_OPT_SUP_LIST_LBL" Then
									validateresponse = ""
								Else
									' The value comes from the first row of the recordset for the
									' field's table in ScreensetRecordSets. Without that recordset
									' the field counts as empty.
									If ScreensetRecordSets.Contains(GetTableName(Nothing, ScreensetVars.Item(pipevstemp).fieldname, Nothing)) Then
										tbr = ScreensetRecordSets.Item(GetTableName(Nothing, ScreensetVars.Item(pipevstemp).fieldname, Nothing)).zDataTable.rows(0)
										validateresponse = tbr.Item(ScreensetVars.Item(pipevstemp).fieldname) & Nothing
									Else
										validateresponse = Nothing
									End If
								End If
								On Error GoTo ErrorHandler:
								' Disabled fields with a value are saved using the recordset's own
								' table and where clause. Enabled fields get the
								' forbidden-character and required checks instead.
								If ScreensetVars.Item(pipevstemp).disabled = True Then
									If validateresponse <> Nothing Then
										On Error Resume Next
										SaveSQLToDatabase(ScreensetRecordSets.Item(GetTableName(Nothing, ScreensetVars.Item(pipevstemp).fieldname, Nothing)).pcfile, ScreensetRecordSets.Item(GetTableName(Nothing, ScreensetVars.Item(pipevstemp).fieldname, Nothing)).where, ScreensetVars.Item(pipevstemp).fieldname, Nothing)
										On Error GoTo ErrorHandler:
									End If
								Else
									If ScreensetVars.Item(pipevstemp).edittype = "30" Or ScreensetVars.Item(pipevstemp).edittype = "18" Then
										If InStr(validateresponse, ";") > 0 Or InStr(validateresponse, "<") > 0 Or InStr(validateresponse, ">") > 0 Then
											Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "The following characters are not allowed in this field: ; < >", errormsgtype, ErrorCollection, Nothing)
										End If
									End If
									If validateresponse = Nothing And ScreensetVars.Item(pipevstemp).isoptional = False Then
										Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Response required.", errormsgtype, ErrorCollection, Nothing)
									End If
								End If
								' Same check as in the group path: the numeric test uses the
								' master edit type 7.
								If MasterVarcollection.Item(ScreensetVars.Item(pipevstemp).fieldname).edittype = 7 Then
									If IsCleanNumeric(validateresponse) = False Then
										Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Numeric fields cannot contain non numeric characters.", errormsgtype, ErrorCollection, Nothing)
									End If
								End If
								If ScreensetVars.Item(pipevstemp).may_require_notes Then
									' In section D only fields whose names start with PBP_D_RICS
									' (InStr returns 1) get the notes check. In other sections
									' every flagged field is checked.
									If section <> "D" Or InStr(ScreensetVars.Item(pipevstemp).fieldname, "PBP_D_RICS") = 1 Then
										If ScreensetVars.Item(pipevstemp).fieldname = "PBP_B14C_THP_MSG_PERIOD" Then
											CheckItem_for_Notes(ScreensetVars.Item(pipevstemp).fieldname,
															  "PBP_B14C_NOTES_THMG", ScreensetVars.Item(pipevstemp).edittype, ScreensetVars.Item(pipevstemp).fielddata, ScreensetVars.Item(pipevstemp).fieldvalue, ErrorCollection, ScreensetVars)
										Else
											CheckItem_for_Notes(ScreensetVars.Item(pipevstemp).fieldname,
															  Screens.Item(cnt).notes_fieldname, ScreensetVars.Item(pipevstemp).edittype, ScreensetVars.Item(pipevstemp).fielddata, ScreensetVars.Item(pipevstemp).fieldvalue, ErrorCollection, ScreensetVars)
										End If
									End If
								End If
								If ScreensetVars.Item(pipevstemp).notes Then
									Dim NotesField As String = ""
									NotesField = GetValidateValue(ScreensetVars.Item(pipevstemp).fieldname) & Nothing
									If NotesField <> Nothing And IsAlphaNum(NotesField) = False Then
										Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Notes must contain at least one a-z, A-Z or 0-9 character. Please enter a more descriptive note.", errormsgtype, ErrorCollection, Nothing)
									End If
									' Limits here are: MRX_NOTES 225 after trimming; the
									' disease-state notes fields 250 with all spaces removed; the
									' B19 eligibility and note fields 1000 after trimming;
									' everything else 3000.
									If ScreensetVars.Item(pipevstemp).fieldname = "MRX_NOTES" Then
										If Len(Trim(GetValidateValue(ScreensetVars.Item(pipevstemp).fieldname) & Nothing)) > 225 Then
											Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for Section RX note fields.  The notes entry must be 225 characters or less.", errormsgtype, ErrorCollection, Nothing)
										End If
									ElseIf ScreensetVars.Item(pipevstemp).fieldname = "MRX_D_DISEASE_STATES_NOTES" OrElse ScreensetVars.Item(pipevstemp).fieldname = "MAX_RAI_STATES_EHC_NOTES_1RX" OrElse ScreensetVars.Item(pipevstemp).fieldname = "MAX_RAI_STATES_EHC_NOTES_2RX" OrElse ScreensetVars.Item(pipevstemp).fieldname = "MAX_RAI_STATES_EHC_NOTES_3RX" Then
										If Len(Replace(Trim(GetValidateValue(ScreensetVars.Item(pipevstemp).fieldname)), " ", Nothing)) > 250 Then
											Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for the Disease State Notes field.  The notes entry must be 250 characters or less.", errormsgtype, ErrorCollection, Nothing)
										End If
									ElseIf ScreensetVars.Item(pipevstemp).fieldname = "PBP_B19_WHP_ELIGIBIL_CRIT" Or ScreensetVars.Item(pipevstemp).fieldname = "PBP_B19_C_RI_EC_NOTES_1" Or ScreensetVars.Item(pipevstemp).fieldname = "PBP_B19_C_RI_EC_NOTES_2" Or ScreensetVars.Item(pipevstemp).fieldname = "PBP_B19_C_RI_EC_NOTES_3" Then
										If Len(Trim(GetValidateValue(ScreensetVars.Item(pipevstemp).fieldname) & Nothing)) > 1000 Then
											Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for the eligibility criteria field.  The notes entry must be 1000 characters or less.", errormsgtype, ErrorCollection, Nothing)
										End If
									Else
										If Len(Trim(GetValidateValue(ScreensetVars.Item(pipevstemp).fieldname)) & "") > 3000 Then
											Fill_Warn_Array(ScreensetVars, ScreensetVars.Item(pipevstemp).fieldname, "Notes exceeds the maximum length allowed for note fields.  The notes entry must be 3000 characters or less.", errormsgtype, ErrorCollection, Nothing)
										End If
									End If
								End If
							End If
						Next
					End If
					' The cursor advances to where the scan stopped, normally the first variable
					' of the next screen. After a scan that found the screen and ran to the end,
					' it is one past the last item.
					firstmultiplescreenctr = pipevstemp
				End If
			End If
		Next cnt
		' Runs once after all screens, over ScreensetVars.
		If section = "C" Then ValidatePOS_OOPGropuNotes(ScreensetVars, ErrorCollection)

		Dim pbpc As DataSet = Nothing
		Dim pbps As DataSet = Nothing
		Dim MedicarePlanType As String = Nothing
		Dim NetworkFlag As String = Nothing
		Dim OONSpecialNeedsPlan As String = Nothing
		Dim MRXCatList As String = Nothing
		Dim pbpcList As String = Nothing
		Dim Spl As Boolean = False
		Dim NewService As Boolean = True
		Dim ShowTelePH As String = ""
		Dim AncillarySrv As String = ""

		' Section C cross-checks, comparing stored plan lists with the values gathered by
		' ValidateC_Multiples during the loop.
		If section = "C" Then

			' The OON checks run only when at least one out-of-network list was gathered. The & ""
			' keeps Trim from receiving Nothing.
			If Trim(OON_MC_Services & "") <> Nothing Or Trim(OON_NMC_Services & "") <> Nothing Then
				Dim missingcats As String = Nothing
				' These dictionaries map category codes to display names for the Medicare-covered
				' and non-Medicare-covered OON lists. They are used only to build message text.
				Dim PPO_Category_List As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_OON_MC_BENDESC_CATS", True)
				Dim OON_Category_List As Dictionary(Of String, String) = Load_Services_SubCat("PBP_C_OON_NMC_BENDESC_CATS", True)

				' Reads one row of plan settings, joined across pbp, pbpb15 and pbpb7_2 by qid.
				' The qid is quoted with any embedded apostrophes doubled.
				tabledefine = "select pbp_a_plan_type,pbp_a_network_flag,PBP_B7J_BENDESC_YN, PBP_A_SPECIAL_NEED_FLAG,PBP_A_SPECIAL_NEED_PLAN_TYPE, MRX_B_HI_YN " & _
								" from pbp a, pbpb15 b, pbpb7_2 c where a.qid = b.qid and  a.qid = c.qid and a.qid = '" & Replace(locqid, "'", "''") & "'"
				pbps = OpenRecordset(tabledefine, PBPDataConn, Nothing)
				' With no row, the flags keep their defaults: Spl stays False and the strings stay
				' Nothing or empty.
				If pbps.Tables("BASE").Rows.Count > 0 Then
					NetworkFlag = Trim(pbps.Tables("BASE").Rows(0).Item("pbp_a_network_flag") & Nothing)
					MedicarePlanType = Trim(pbps.Tables("BASE").Rows(0).Item("pbp_a_plan_type") & Nothing)
					OONSpecialNeedsPlan = Trim(pbps.Tables("BASE").Rows(0).Item("PBP_A_SPECIAL_NEED_FLAG") & Nothing)
					' Spl is set only when the special-needs plan type is "3"; it gates the 13g
					' checks.
					If Trim(pbps.Tables("BASE").Rows(0).Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & Nothing) = "3" Then Spl = True
					ShowTelePH = Trim(pbps.Tables("BASE").Rows(0).Item("MRX_B_HI_YN") & Nothing)
					AncillarySrv = Trim(pbps.Tables("BASE").Rows(0).Item("PBP_B7J_BENDESC_YN") & Nothing)
				End If
				pbps.Dispose()
				MRXCatList = Nothing
				NewService = True
				' Reads the stored OON category lists for this plan from pbpc.
				tabledefine = "select PBP_C_OON_MC_BENDESC_CATS,PBP_C_OON_NMC_BENDESC_CATS from pbpc where qid = '" & Replace(locqid, "'", "''") & "'"
				pbpc = OpenRecordset(tabledefine, PBPDataConn, Nothing)
				If pbpc.Tables("BASE").Rows.Count > 0 Then
					' pbpcList holds the stored non-Medicare-covered OON categories as a
					' ';'-separated list.
					If Trim(pbpc.Tables("BASE").Rows(0).Item("PBP_C_OON_NMC_BENDESC_CATS") & Nothing) <> Nothing Then pbpcList = Trim(pbpc.Tables("BASE").Rows(0).Item("PBP_C_OON_NMC_BENDESC_CATS") & Nothing)
					' With network flag "3" no Medicare-covered list is taken, so the
					' missing-category check for that list is skipped.
					If NetworkFlag = "3" Then
					Else
						' When services were gathered, the current in-memory value of
						' PBP_C_OON_MC_BENDESC_CATS is used and cut down. Otherwise the stored
						' column is used as it is.
						If OON_MC_Services <> Nothing Then
							MRXCatList = Inference.GetDictionaryValue(eVar(v.PBP_C_OON_MC_BENDESC_CATS), "fieldvalue")

							' Mid is 1-based and IndexOf is 0-based. The first call keeps what
							' lies before "20", and the second starts at "3-1". Example:
							' "1a;1b;3-1;7b;20;" becomes "1a;1b;3-1;7b;", then "3-1;7b;".
							MRXCatList = Mid(MRXCatList, 1, MRXCatList.IndexOf("20"))
							MRXCatList = Mid(MRXCatList, MRXCatList.IndexOf("3-1") + 1)
						Else
							If Trim(pbpc.Tables("BASE").Rows(0).Item("PBP_C_OON_MC_BENDESC_CATS") & Nothing) <> Nothing Then MRXCatList = Trim(pbpc.Tables("BASE").Rows(0).Item("PBP_C_OON_MC_BENDESC_CATS") & Nothing)
						End If
					End If

					pbpc.Dispose()
					Dim thisitem As String = Nothing
					Dim thisitem1 As String = Nothing
					Dim herror As Boolean = False
					' An empty stored list becomes ";" and clears NewService, so the later
					' missing-category comparison is skipped. Splitting ";" gives only empty
					' items, which match no category.
					If pbpcList = Nothing Then
						pbpcList = ";"
						NewService = False
					End If

					' First direction: every stored category is tested against Section B. With a
					' trailing ';' the last piece of the split is empty, and the loop, stopping
					' one short of UBound, skips it. Example: "7f;13a;" splits into three items,
					' and the loop reads only "7f" and "13a".
					If Trim(OON_NMC_Services & "") <> Nothing Then

						If pbpcList <> Nothing Then
							PipeDelimVS = Split(pbpcList, ";")
							For PipeInx = 0 To UBound(PipeDelimVS) - 1
								thisitem = PipeDelimVS(PipeInx)
								herror = False
								' A category is flagged when its OSB benefit field, or every one
								' of its fields for multi-field categories, does not hold "2". 13g
								' also requires Spl, 14b requires special-need flag "2", 14c7 is
								' excused when AncillarySrv (B7J) is "1", and 15 is flagged
								' whenever MRX_B_HI_YN is not "1".
								If (thisitem = "3-1" And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_CRS").VALUE & Nothing <> "2") _
												  Or (thisitem = "3-2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_ICRS").VALUE & Nothing <> "2") _
												  Or (thisitem = "3-3" And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_PRS").VALUE & Nothing <> "2") _
												  Or (thisitem = "3-4" And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_SETPAD").VALUE & Nothing <> "2") _
												  Or (thisitem = "7b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B7B_BENDESC_AMO_RC").VALUE & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B7B_BENDESC_AMO_OTHER").VALUE & Nothing <> "2") _
												  Or (thisitem = "7f" And DataEntryOSBObject.OSB_Collection.Item("PBP_B7F_BENDESC_AMO_RF").VALUE & Nothing <> "2") _
												  Or (thisitem = "9d" And DataEntryOSBObject.OSB_Collection.Item("PBP_B9D_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "10b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B10B_BENDESC_AMO_PAL").VALUE & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B10B_BENDESC_AMO_AL").VALUE & Nothing <> "2") _
												  Or (thisitem = "13a" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13A_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13B_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13c" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13C_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13d" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13D_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13e" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13E_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13f" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13F_BENDESC_AMO").VALUE & Nothing <> "2") _
												  Or (thisitem = "13g" And DataEntryOSBObject.OSB_Collection.Item("PBP_B13G_BENDESC_AMO").VALUE & Nothing <> "2" And Spl = True) _
												  Or (thisitem = "14b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14B_BENDESC_RPE_AMO").Value & Nothing <> "2" And OONSpecialNeedsPlan = "2") _
												  Or (thisitem = "14c1" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_HEC").Value & Nothing <> "2") _
												  Or (thisitem = "14c2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_NTB").Value & Nothing <> "2") _
												  Or (thisitem = "14c3" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_SC").Value & Nothing <> "2") _
												  Or (thisitem = "14c4" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_MHC").Value & Nothing <> "2") _
												  Or (thisitem = "14c5" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_EDM").Value & Nothing <> "2") _
												  Or (thisitem = "14c6" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_TM").Value & Nothing <> "2") _
												  Or (thisitem = "14c7" And (AncillarySrv <> "1" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_RAT").Value & Nothing <> "2")) _
												  Or (thisitem = "14c8" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_BSD").Value & Nothing <> "2") _
												  Or (thisitem = "14c9" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_CS").Value & Nothing <> "2") _
												  Or (thisitem = "14c10" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_ISA").Value & Nothing <> "2") _
												  Or (thisitem = "14c11" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_PRS").Value & Nothing <> "2") _
												  Or (thisitem = "14c12" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_MNT").Value & Nothing <> "2") _
												  Or (thisitem = "14c13" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_IMR").Value & Nothing <> "2") _
												  Or (thisitem = "14c14" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_RP").Value & Nothing <> "2") _
												  Or (thisitem = "14c15" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_WIG").Value & Nothing <> "2") _
												  Or (thisitem = "14c16" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_WM").Value & Nothing <> "2") _
												  Or (thisitem = "14c17" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_AT").Value & Nothing <> "2") _
												  Or (thisitem = "14c18" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_THP_MSG").Value & Nothing <> "2") _
												  Or (thisitem = "14c19" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_ADCS").Value & Nothing <> "2") _
												  Or (thisitem = "14c20" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_HBPC").Value & Nothing <> "2") _
												  Or (thisitem = "14c21" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_IHSS").Value & Nothing <> "2") _
												  Or (thisitem = "14c22" And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_SCE").Value & Nothing <> "2") _
												  Or (thisitem = "15" And ShowTelePH <> "1") _
												  Or (thisitem = "16a" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_PC").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_FT").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_DX").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_OE").Value & Nothing <> "2") _
												  Or (thisitem = "16b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_ES").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_DS").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_RS").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_END").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_PERI").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_EXT").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_POO").Value & Nothing <> "2") _
												  Or (thisitem = "17a" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17A_BENDESC_AMO_REX").VALUE & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17A_BENDESC_AMO_OTHER").VALUE & Nothing <> "2") _
												  Or (thisitem = "17b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_CL").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGI").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGS").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGF").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_UPG").Value & Nothing <> "2") _
												  Or (thisitem = "18a" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18A_BENDESC_AMO_RHT").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18A_BENDESC_AMO_FHA").Value & Nothing <> "2") _
												  Or (thisitem = "18b" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_IE").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_OE").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_OTE").Value & Nothing <> "2" And DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_AT").Value & Nothing <> "2") Then
									herror = True
								End If

								' Any flagged category clears NewService, which suppresses the
								' later missing-category summary. For 14c7 the message also names
								' the B7J condition.
								If herror = True Then
									NewService = False
									If thisitem = "14c7" Then
										Fill_Warn_Array(ScreensetVars, "PBP_C_OON_NMC_BENDESC_CATS", OON_Category_List.Item(thisitem) & " category cannot be selected on OON - General - Base 2 unless a mandatory enhanced benefit is offered in Section B or Additional Telehealth Services (B7J) is Yes.", errormsgtype, ErrorCollection, Nothing)
									Else
										Fill_Warn_Array(ScreensetVars, "PBP_C_OON_NMC_BENDESC_CATS", OON_Category_List.Item(thisitem) & " category cannot be selected on OON - General - Base 2 unless a mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection, Nothing)
									End If
								End If
							Next
						End If
					End If

					If pbpcList <> Nothing Then
						' Second direction: each category in the current screen value of
						' PBP_C_OON_NMC_BENDESC_CATS that is absent from the stored list is
						' flagged when one of its OSB fields holds "2".
						PipeDelimVS = Split(ScreensetVars.Item("PBP_C_OON_NMC_BENDESC_CATS").fieldvalue, ";")
						For PipeInx = 0 To UBound(PipeDelimVS) - 1
							thisitem1 = PipeDelimVS(PipeInx)
							herror = False
							' Wrapping both the list and the item in ';' makes InStr an exact-item
							' test. For example, ";14c1;" is not found in ";14c10;".
							If (thisitem1 = "3-1" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_CRS").VALUE & Nothing = "2") _
												  Or (thisitem1 = "3-2" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_ICRS").VALUE & Nothing = "2") _
												  Or (thisitem1 = "3-3" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_PRS").VALUE & Nothing = "2") _
												  Or (thisitem1 = "3-4" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B3_BENDESC_AMO_SETPAD").VALUE & Nothing = "2") _
												  Or (thisitem1 = "7b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B7B_BENDESC_AMO_RC").VALUE & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B7B_BENDESC_AMO_OTHER").VALUE & Nothing = "2")) _
												  Or (thisitem1 = "7f" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B7F_BENDESC_AMO_RF").VALUE & Nothing = "2") _
												  Or (thisitem1 = "9d" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B9D_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "10b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B10B_BENDESC_AMO_PAL").VALUE & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B10B_BENDESC_AMO_AL").VALUE & Nothing = "2")) _
												  Or (thisitem1 = "13a" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13A_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13B_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13c" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13C_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13d" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13D_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13e" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13E_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13f" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13F_BENDESC_AMO").VALUE & Nothing = "2") _
												  Or (thisitem1 = "13g" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B13G_BENDESC_AMO").VALUE & Nothing = "2" And Spl = True) _
												  Or (thisitem1 = "14b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14B_BENDESC_RPE_AMO").Value & Nothing = "2" And OONSpecialNeedsPlan = "2") _
												  Or (thisitem1 = "14c1" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_HEC").Value & Nothing = "2") _
												  Or (thisitem1 = "14c2" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_NTB").Value & Nothing = "2") _
												  Or (thisitem1 = "14c3" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_SC").Value & Nothing = "2") _
												  Or (thisitem1 = "14c4" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_MHC").Value & Nothing = "2") _
												  Or (thisitem1 = "14c5" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_EDM").Value & Nothing = "2") _
												  Or (thisitem1 = "14c6" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_TM").Value & Nothing = "2") _
												  Or (thisitem1 = "14c7" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_RAT").Value & Nothing = "2") _
												  Or (thisitem1 = "14c8" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_BSD").Value & Nothing = "2") _
												  Or (thisitem1 = "14c9" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_CS").Value & Nothing = "2") _
												  Or (thisitem1 = "14c10" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_ISA").Value & Nothing = "2") _
												  Or (thisitem1 = "14c11" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_PRS").Value & Nothing = "2") _
												  Or (thisitem1 = "14c12" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_MNT").Value & Nothing = "2") _
												  Or (thisitem1 = "14c13" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_IMR").Value & Nothing = "2") _
												  Or (thisitem1 = "14c14" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_RP").Value & Nothing = "2") _
												  Or (thisitem1 = "14c15" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_WIG").Value & Nothing = "2") _
												  Or (thisitem1 = "14c16" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_WM").Value & Nothing = "2") _
												  Or (thisitem1 = "14c17" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_AMO_AT").Value & Nothing = "2") _
												  Or (thisitem1 = "14c18" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_THP_MSG").Value & Nothing = "2") _
												  Or (thisitem1 = "14c19" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_ADCS").Value & Nothing = "2") _
												  Or (thisitem1 = "14c20" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_HBPC").Value & Nothing = "2") _
												  Or (thisitem1 = "14c21" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_IHSS").Value & Nothing = "2") _
												  Or (thisitem1 = "14c22" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And DataEntryOSBObject.OSB_Collection.Item("PBP_B14C_BENDESC_SCE").Value & Nothing = "2") _
												  Or (thisitem1 = "15" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And ShowTelePH = "1") _
												  Or (thisitem1 = "16a" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_PC").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_FT").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_DX").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16A_BENDESC_AMO_OE").Value & Nothing = "2")) _
												  Or (thisitem1 = "16b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_ES").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_DS").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_RS").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_END").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_PERI").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_EXT").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B16B_BENDESC_AMO_POO").Value & Nothing = "2")) _
												  Or (thisitem1 = "17a" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B17A_BENDESC_AMO_REX").VALUE & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B17A_BENDESC_AMO_OTHER").VALUE & Nothing = "2")) _
												  Or (thisitem1 = "17b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_CL").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGI").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGS").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_EGF").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B17B_BENDESC_AMO_UPG").Value & Nothing = "2")) _
												  Or (thisitem1 = "18a" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B18A_BENDESC_AMO_RHT").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B18A_BENDESC_AMO_FHA").Value & Nothing = "2")) _
												  Or (thisitem1 = "18b" And InStr(";" & pbpcList, ";" & thisitem1 & ";") = 0 And (DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_IE").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_OE").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_OTE").Value & Nothing = "2" Or DataEntryOSBObject.OSB_Collection.Item("PBP_B18B_BENDESC_AMO_AT").Value & Nothing = "2")) Then
								herror = True
							End If
							' Each missing category clears NewService and is reported as one that
							' must be selected.
							If herror = True Then
								NewService = False
								Fill_Warn_Array(ScreensetVars, "PBP_C_OON_NMC_BENDESC_CATS", OON_Category_List.Item(thisitem1) & " category must be selected on OON - General - Base 2 since a mandatory enhanced benefit is offered in Section B.", errormsgtype, ErrorCollection, Nothing)
							End If
						Next
					End If
				End If

				' Medicare-covered completeness: each category in MRXCatList, with "7j;" removed,
				' must appear in OON_MC_Services. The names of missing categories are joined with
				' a comma and a line break.
				If MRXCatList = Nothing Then
				Else
					Dim OpsSuppAry() As String = Split(MRXCatList.Replace("7j;", ""), ";")

					For PipeInx = 0 To UBound(OpsSuppAry) - 1
						' Exact-item test by wrapping both sides in ';'. Example: OON_MC_Services
						' "3-1;7b" contains ";7b;" once wrapped, but not ";7f;".
						If InStr(";" & OON_MC_Services & ";", ";" & OpsSuppAry(PipeInx) & ";") = 0 Then
							If missingcats <> Nothing Then missingcats = missingcats & ", " & Chr(13) & Chr(10)
							missingcats = missingcats & PPO_Category_List(OpsSuppAry(PipeInx))
						End If
					Next
					If missingcats <> Nothing Then
						' Plan types "04", "31" and "44" get the 'at least once' wording; every
						' other plan type gets the 'selected for Out-of-Network' wording.
						If MedicarePlanType = "04" Or MedicarePlanType = "31" Or MedicarePlanType = "44" Then
							Fill_Warn_Array(ScreensetVars, Nothing, "Not all Medicare-covered service categories were selected at least once In an Out-Of-Network group.  The following categories were Not selected " & Chr(13) & Chr(10) & missingcats, errormsgtype, ErrorCollection, Nothing)
						Else
							Fill_Warn_Array(ScreensetVars, Nothing, "Not all Medicare-covered service categories selected for Out-of-Network were selected in an Out-of-Network group. The following categories were Not selected " & Chr(13) & Chr(10) & missingcats, errormsgtype, ErrorCollection, Nothing)
						End If
					End If
				End If

				' Non-Medicare-covered completeness runs only when the gathered list differs from
				' the stored one and no category error has cleared NewService. Each stored
				' category missing from OON_NMC_Services is named.
				If OON_NMC_Services <> pbpcList And NewService Then
					missingcats = Nothing
					PipeDelimVS = Split(pbpcList, ";")
					For PipeInx = 0 To UBound(PipeDelimVS) - 1
						If InStr(";" & OON_NMC_Services & ";", ";" & PipeDelimVS(PipeInx) & ";") = 0 Then
							If missingcats <> Nothing Then missingcats = missingcats & ", " & Chr(13) & Chr(10)
							missingcats = missingcats & OON_Category_List.Item(PipeDelimVS(PipeInx))
						End If
					Next
					If missingcats <> Nothing Then
						If MedicarePlanType = "04" Or MedicarePlanType = "31" Or MedicarePlanType = "44" Then
							Fill_Warn_Array(ScreensetVars, Nothing, "Not all Non-Medicare-covered service categories were selected at least once in an Out-of-Network group.  The following categories were Not selected " & Chr(13) & Chr(10) & missingcats, errormsgtype, ErrorCollection, Nothing)
						Else
							Fill_Warn_Array(ScreensetVars, Nothing, "Not all Non-Medicare-covered service categories selected for Out-of-Network were selected in an Out-of-Network group. The following categories were Not selected " & Chr(13) & Chr(10) & missingcats, errormsgtype, ErrorCollection, Nothing)
						End If
					End If
				End If
			End If

			'---------------------------------------------------------Validate that all services in a POS group are services in the POS network (C.pos_mc_bendesc_subcats, c.pos_nmc_bendesc_subcats)

			Dim subcats() As String
			Dim multiplesubcatnames As String = Nothing
			Dim tbrb As Dictionary(Of String, String)
			Dim buildthis As String = Nothing
			' Index 0 is the Medicare-covered POS subcategory column and index 1 is the
			' non-Medicare-covered one. The same index selects the matching POS_Subcats element.
			subcats = New String(1) {}
			subcats(0) = "PBP_C_POS_MC_BENDESC_SUBCATS"
			subcats(1) = "PBP_C_POS_NMC_BENDESC_SUBCATS"

			' Reads the stored POS subcategory lists for this plan into pbpc.
			tabledefine = "select PBP_C_POS_MC_BENDESC_SUBCATS,PBP_C_POS_NMC_BENDESC_SUBCATS from pbpc where qid = '" & Replace(locqid, "'", "''") & "'"
			pbpc = OpenRecordset(tabledefine, PBPDataConn, Nothing)
			If pbpc.Tables("BASE").Rows.Count > 0 Then
				' PipeVSindex is reused here as the column index.
				For PipeVSindex = LBound(subcats) To UBound(subcats)
					MRXCatList = Nothing
					pbpcList = Nothing
					If Trim(pbpc.Tables("BASE").Rows(0).Item(subcats(PipeVSindex)) & Nothing) <> Nothing Then
						MRXCatList = Trim(pbpc.Tables("BASE").Rows(0).Item(subcats(PipeVSindex)) & Nothing)
						' Only the Medicare-covered list is trimmed. Leading entries up to and
						' including "2", or failing that "1b" or "1a", are dropped when found at
						' the expected start positions, so they never count as missing. Examples:
						' "1a;1b;2;3-1;" and "2;3-1;" both become "3-1;", and "1a;3-1;" also
						' becomes "3-1;".
						If PipeVSindex = 0 Then
							If InStr(MRXCatList, ";2") = 6 Then
								MRXCatList = Mid(MRXCatList, InStr(MRXCatList, ";2") + 3)
							Else
								If InStr(MRXCatList, "2") = 4 Or InStr(MRXCatList, "2") = 1 Then
									MRXCatList = Mid(MRXCatList, InStr(MRXCatList, "2") + 2)
								Else
									If InStr(MRXCatList, "1b") = 4 Or InStr(MRXCatList, "1b") = 1 Then
										MRXCatList = Mid(MRXCatList, InStr(MRXCatList, "1b") + 3)
									Else
										If InStr(MRXCatList, "1a") = 1 Then
											MRXCatList = Mid(MRXCatList, InStr(MRXCatList, "1a") + 3)
										End If
									End If
								End If
							End If
						End If
					End If
					' And binds tighter than Or, and both arms require POS_Subcats to differ from
					' the stored list. The check therefore runs whenever they differ, including
					' when nothing was gathered.
					If POS_Subcats(PipeVSindex) <> MRXCatList And POS_Subcats(PipeVSindex) <> Nothing Or (POS_Subcats(PipeVSindex) <> MRXCatList And POS_Subcats(PipeVSindex) = Nothing) Then
						multiplesubcatnames = Nothing
						' Stored categories whose ';'-wrapped code is absent from the gathered
						' list are collected by display name. As above, the empty piece after the
						' last ';' is skipped.
						tbrb = Load_Services_SubCat(subcats(PipeVSindex), True)
						PipeDelimVS = Split(MRXCatList, ";")
						For PipeInx = 0 To UBound(PipeDelimVS) - 1
							If InStr(";" & POS_Subcats(PipeVSindex) & ";", ";" & PipeDelimVS(PipeInx) & ";") = 0 Then
								If multiplesubcatnames <> Nothing Then
									multiplesubcatnames = multiplesubcatnames & ", " & Chr(13) & Chr(10)
								End If

								If PipeVSindex = 0 Then
									multiplesubcatnames = multiplesubcatnames & tbrb.Item(PipeDelimVS(PipeInx))
								Else
									multiplesubcatnames = multiplesubcatnames & tbrb.Item(PipeDelimVS(PipeInx))
								End If
							End If
						Next
						' buildthis names the list in the message text.
						If PipeVSindex = 0 Then
							buildthis = "Point of Service Medicare-covered"
						Else
							If PipeVSindex = 1 Then
								buildthis = "Point of Service Non-Medicare-covered"
							End If
						End If
						If multiplesubcatnames <> Nothing Then
							Fill_Warn_Array(ScreensetVars, Nothing, "Not all service categories selected for " & buildthis & " were selected in a " & buildthis & " group. The following categories were not selected: " & Chr(13) & Chr(10) & multiplesubcatnames, errormsgtype, ErrorCollection, Nothing)
						End If
					End If
				Next
			End If
		End If

		' Final cleanup releases the plan dataset and the shared group dataset and clears the
		' de_public group state, so no group context outlives this run. Errors during cleanup are
		' ignored.
		If Not pbpc Is Nothing Then pbpc.Dispose()
		On Error Resume Next
		lastscreenname = Nothing
		If Not de_public.ValidateMultipledataset Is Nothing Then
			de_public.ValidateMultipledataset.Dispose()
		End If
		de_public.ValidateMultipledatasetWhere = ""
		de_public.ValidateMultipledatasetPcfile = ""
		de_public.UseValidateMultipleRecordset = False
		vars = Nothing
		On Error GoTo ErrorHandler:

		' Section-wide special rules run last, over all of ScreensetVars, after every field check
		' and group check.
		PBPValidateSectionSpecial(validate_pc_file, locqid, ScreensetVars, section, ErrorCollection)

		Exit Sub
' Reached by any error raised while GoTo ErrorHandler is active. The message appears only when
' ShowErrors is set.
ErrorHandler:
		If ShowErrors Then
			MsgBox("An error occurred in PBPValidate.  Please see your System Administrator." & vbCrLf & vbCrLf & "Error is:  " & Err.Description)
		End If
		' Resume Next continues at the statement after the one that failed, so validation goes on
		' with the remaining checks. Any value that statement was meant to assign keeps its prior
		' contents.
		Resume Next
	End Sub
End Module
