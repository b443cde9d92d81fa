' Reports whether any pharmacy tier row for the current record has a cost field set to zero.
' HasRXZeroCostTier reads the pbpmrx_t rows whose qid matches de_public.public_de_qid, with single
' quotes doubled so the value stays inside the SQL literal. It checks a fixed set of copay and
' coinsurance columns on each row and stops at the first row where one of them is zero but not
' blank. Any runtime error shows a message box and returns False.
Partial Module basPBPValidate

	'New function HasRXZeroCostTier added
	Public Function HasRXZeroCostTier() As Boolean
		' Holds the dataset from OpenRecordset. It is disposed on both the normal path and the
		' error path.
		Dim rs As DataSet
		' Stays False unless the loop finds a qualifying row, so it becomes the function's result
		' after the loop.
		Dim hasZeroCost As Boolean = False
		Dim intI As Integer = 0

		' Sets a default result before any step that can fail.
		HasRXZeroCostTier = False

		' From here on, a failed query, a column missing from the row, or any other runtime error
		' jumps to errHandler.
		On Error GoTo errHandler

		'Check for Tier Zero Cost
		rs = OpenRecordset("select * from pbpmrx_t where qid = '" & Replace(de_public.public_de_qid, "'", "''") & "'", PBPDataConn, Nothing)

		' Only the "BASE" table of the dataset is read. If it has no rows, the loop is skipped and
		' the result is False.
		If rs.Tables("BASE").Rows.Count > 0 Then
			'Rewrote to use data set
			For intI = 0 To rs.Tables("BASE").Rows.Count - 1
				With rs.Tables("BASE").Rows(intI)
					' Each column forms one clause of the form Val(x) = 0 And Trim(x) <> "". And
					' binds tighter than Or, so every pair is tested as a unit. Appending
					' vbNullString turns a null field into empty text. For example, "0.00" gives
					' Val 0 and is non-blank, so it qualifies. An empty or null field also gives
					' Val 0 but fails the non-blank test, so a missing value never counts as zero
					' cost. "5" fails on Val. Val reads only a leading number, so non-numeric text
					' also parses to 0. Or and And do not short-circuit, so every column is read
					' even after a match.
					If Val(.Item("MRX_TIER_RSTD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSTD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSTD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSTD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSTD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSTD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSTD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSPFD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSPFD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_RSSTD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_RSSTD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_OONP_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_OONP_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_OONP_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_OONP_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_OONP_COPAY_OTHNUM") & vbNullString) = 0& And Trim(.Item("MRX_TIER_OONP_COPAY_OTHNUM") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_OONP_COINS_OTHNUM") & vbNullString) = 0& And Trim(.Item("MRX_TIER_OONP_COINS_OTHNUM") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSTD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSTD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSPFD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSPFD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COINS_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COPAY_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COPAY_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COINS_2M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COINS_2M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COPAY_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COPAY_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_MOSSTD_COINS_3M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_MOSSTD_COINS_3M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_LTCP_COPAY_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_LTCP_COPAY_1M") & vbNullString) <> vbNullString Or Val(.Item("MRX_TIER_LTCP_COINS_1M") & vbNullString) = 0& And Trim(.Item("MRX_TIER_LTCP_COINS_1M") & vbNullString) <> vbNullString Then
						hasZeroCost = True
						' Only the first qualifying row matters, so later rows are not examined.
						Exit For
					End If
				End With
			Next
		End If
		' Releases the dataset before the result is assigned and the function returns.
		rs.Dispose()
		HasRXZeroCostTier = hasZeroCost
		Exit Function

errHandler:
		' The error path always returns False, so to a caller a failure looks the same as having
		' no zero-cost tier. The message box is the only signal of the error.
		HasRXZeroCostTier = False
		' rs is still Nothing if OpenRecordset itself raised the error, so it is disposed only
		' when it was assigned.
		If rs IsNot Nothing Then rs.Dispose()
		' Err.Description and Err.Number describe the error that caused the jump to this handler.
		MsgBox("An error has occurred in HasRXZeroCostTier.  Please see your System Administrator for Assistance." & vbCrLf & "Error:" & Err.Description & " (" & Err.Number & ")")
		Exit Function
	End Function

End Module
