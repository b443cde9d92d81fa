' Strips category codes from the semicolon-delimited PBP_D_OPT_SECB_CATS list of every pbpd_opt
' row stored for one qid, when the OSB_Collection fields tied to that category all hold a value
' other than "3"; some categories are stripped with no field test at all. Each category is tested
' in a fixed order under a running slot number, and each removal is handed to UpdateWkbWkdArray
' together with the shared BW_Names array and the OSP_update_codes table. A row whose list changed
' is written back, and deleted as well when nothing is left in it. After all rows, DisplayWarn
' receives BW_Names and the deletion count when rows were deleted or the last changed row kept
' enough codes.
Partial Public Class clsOSB

    ''' <summary>
    ''' Works row by row on the pbpd_opt rows whose qid equals the trimmed locqid. Every change is
    ''' written straight to the database, one row at a time, through SaveSQLToDatabase or
    ''' TransactionExecute. wherefrom is not read here; it is only passed on to DisplayWarn. Any
    ''' error raised after the handler is armed ends the method with a message box, and nothing
    ''' already written is undone by this method.
    ''' </summary>
    Sub Clear_wkd_Op_Benefits(ByVal locqid As String, ByRef wherefrom As String)

        Dim ds As System.Data.DataSet = Nothing
        Dim i As Integer
        Dim Codes As String
        Dim a As Integer
        ' Holds 58 entries, indexes 0 to 57. The slot counter below starts at 1 for VT and reaches
        ' 57 with POS, the array's upper bound.
        Dim OSP_update_codes(57) As String
        Dim tabname As String
        Dim SQLString As String
        Dim benefit_string As String
        Dim data_row As System.Data.DataRow
        ' Slot number of the category being tested, not a count of matches. It is reset to 1 for
        ' each row and raised by one before every later category, so a category's number stays the
        ' same whether or not earlier ones matched.
        Dim gothit As Integer
        ' Counts the rows deleted over the whole call, across all rows. It is the count passed to
        ' DisplayWarn.
        Dim click_gothit As Integer
        Dim click_change_code As String
        Dim m As Integer
        Dim n As Integer
        ' Starts as Nothing. This method never writes it itself; it is handed to each
        ' UpdateWkbWkdArray call and then to DisplayWarn.
        Dim BW_Names() As String = Nothing
        Dim k As Integer
        ' Holds a figure taken from the remaining code list of the last row whose list changed,
        ' computed after each such row is processed.
        Dim local_gothit As Integer
        Dim local_click_gothit As Integer
        Dim T123 As Integer
        Dim L13 As Integer
        Dim temp_click_change_code As String
        ' Only element 0 of this one-element array is used; it goes to every UpdateWkbWkdArray
        ' call.
        Dim local_update_array(0) As String

        ds = New System.Data.DataSet


        ' This call runs before the error handler is armed. An error raised in it is therefore not
        ' caught by this method's handler and goes back to the caller.
        Call Load_OSP_Cat_Names(OSP_update_codes)

        ' From here on, any error jumps to the message at the end of the method. Rows saved or
        ' deleted before the error stay as written.
        On Error GoTo Err_Clear_Opt_Benefits

        click_gothit = 0
        local_gothit = 0
        local_click_gothit = 0

        ' Read once, before the row loop. The value "1" chooses which fields are tested, and which
        ' marker is passed, for categories 1a, 1b and 2; any other value takes the else branches.
        Dim basic_version As String = basPBPValidate.GetBenefitCoverage()

        ' Single quotes in the trimmed qid are doubled so the value stays inside the SQL literal.
        ' For example, "A'1 " becomes 'A''1'. The rows come back in the dataset table named BASE.
        ds = Transaction.OpenRecordset("SELECT * FROM pbpd_opt WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "'", PublicDeclares.de_public.public_de_dataconn, Nothing)
        tabname = "pbpd_opt"
        ' Kept as a base filter and reused for both the update and the delete. For each row it is
        ' narrowed further by PBP_D_OPT_IDENTIFIER.
        SQLString = " WHERE qid = '" & Replace(Trim(locqid), "'", "''") & "' "

        ' With no rows for this qid, nothing is tested or written, and no warning is shown.
        If ds.Tables("BASE").Rows.Count > 0 Then
            ' check opt table for benefits not selected in OPS
            For i = 0 To ds.Tables("BASE").Rows.Count - 1
                data_row = ds.Tables("BASE").Rows(i)
                ' The list holds codes that are each followed by ";", as in "VT;4a;". Appending
                ' vbNullString makes the field text before any comparison.
                Codes = data_row("PBP_D_OPT_SECB_CATS") & vbNullString
                ' An empty list skips every test. Codes then still equals the stored text, so the
                ' row is neither saved nor deleted, even if it has no other benefits.
                If Not Codes = vbNullString Then
                    ' The slots run in this order: VT is 1, 1a is 2, 1b is 3, 2 is 4, 3-1 to 3-4
                    ' are 5 to 8, and so on until POS, which is 57.
                    gothit = 1 ' reset to start at first sub
                    ' compare to values on main page
                    If InStr(";" & Codes, ";VT;") > 0 And OSB_Collection("PBP_C_VT_US_MO").Value & vbNullString <> "3" Then
                        ' Worked example: "VT;1a;" becomes ";VT;1a;", the Replace gives ";1a;",
                        ' and Mid from position 2 gives "1a;". Replace removes every copy, so a
                        ' duplicated code is gone in one step. The list "VT;" ends up as "".
                        Codes = Mid(Replace(";" & Codes, ";VT;", ";"), 2)
                        ' Each removal is reported with the current slot number and a marker
                        ' written in the ";X;" form. Other lists also passed here are not read
                        ' again in this method.
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";CVT;", local_click_gothit)
                    End If
                    ' The increment happens whether or not the category above matched, so slot
                    ' numbers stay fixed. Inserting or removing a step shifts the number of every
                    ' category after it.
                    gothit = gothit + 1
                    ' When basic_version is "1", 1a is removed only if all three of its fields
                    ' differ from "3", and the marker is ;B1A;. Otherwise a single field is tested
                    ' and the marker is ;B1AB;.
                    If basic_version = "1" Then
                        If InStr(";" & Codes, ";1a;") > 0 And OSB_Collection("PBP_B1A_BENDESC_AMO_UP").Value & vbNullString <> "3" And OSB_Collection("PBP_B1A_BENDESC_AMO_AD").Value & vbNullString <> "3" And OSB_Collection("PBP_B1A_BENDESC_AMO_NMCS").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";1a;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B1A;", local_click_gothit)
                        End If
                    Else
                        ' Same code 1a under slot 2, but tested against a different field and
                        ' reported with its own marker.
                        If InStr(";" & Codes, ";1a;") > 0 And OSB_Collection("PBP_B1A_BENDESC_AMO_IACT_BONLY").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";1a;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B1AB;", local_click_gothit)
                        End If
                    End If
                    gothit = gothit + 1
                    If basic_version = "1" Then
                        ' 1b follows the same split as 1a: two fields and marker ;B1B; when
                        ' basic_version is "1", and one field and ;B1BB; otherwise.
                        If InStr(";" & Codes, ";1b;") > 0 And OSB_Collection("PBP_B1B_BENDESC_AMO_AD").Value & vbNullString <> "3" And OSB_Collection("PBP_B1B_BENDESC_AMO_NMCS").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";1b;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B1B;", local_click_gothit)
                        End If
                    Else
                        If InStr(";" & Codes, ";1b;") > 0 And OSB_Collection("PBP_B1B_BENDESC_AMO_BONLY").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";1b;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B1BB;", local_click_gothit)
                        End If
                    End If

                    gothit = gothit + 1
                    If basic_version = "1" Then
                        ' Category 2 also depends on basic_version: two fields with ;B2; when it
                        ' is "1", and one field with ;B2B; otherwise.
                        If InStr(";" & Codes, ";2;") > 0 And OSB_Collection("PBP_B2_BENDESC_AMO_NMCS").Value & vbNullString <> "3" And OSB_Collection("PBP_B2_BENDESC_AMO_AD").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";2;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B2;", local_click_gothit)
                        End If
                    Else
                        If InStr(";" & Codes, ";2;") > 0 And OSB_Collection("PBP_B2_BENDESC_AMO_BONLY").Value & vbNullString <> "3" Then
                            Codes = Mid(Replace(";" & Codes, ";2;", ";"), 2)
                            UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B2B;", local_click_gothit)
                        End If
                    End If

                    gothit = gothit + 1
                    ' Codes 3-1 to 3-4 each get their own slot, 5 to 8, and each is tested against
                    ' its own field. All four pass the same marker, ;B3;.
                    If InStr(";" & Codes, ";3-1;") > 0 And OSB_Collection("PBP_B3_BENDESC_AMO_CRS").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";3-1;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B3;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";3-2;") > 0 And OSB_Collection("PBP_B3_BENDESC_AMO_ICRS").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";3-2;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B3;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";3-3;") > 0 And OSB_Collection("PBP_B3_BENDESC_AMO_PRS").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";3-3;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B3;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";3-4;") > 0 And OSB_Collection("PBP_B3_BENDESC_AMO_SETPAD").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";3-4;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B3;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 4a and 4b have no field test, so they are removed whenever they are present
                    ' in the list.
                    If InStr(";" & Codes, ";4a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";4a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B4A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";4b;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";4b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B4B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 4c, in slot 11, is removed only when all three fields differ from "3". A
                    ' single "3" keeps it in the list.
                    If InStr(";" & Codes, ";4c;") > 0 And OSB_Collection("PBP_B4C_BENDESC_AMO_WEC").Value & vbNullString <> "3" And OSB_Collection("PBP_B4C_BENDESC_AMO_WUC").Value & vbNullString <> "3" And OSB_Collection("PBP_B4C_BENDESC_AMO_WET").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";4c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B4C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";5;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";5;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B5;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";6;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";6;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B6;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 7a, 7c to 7e and 7g to 7k have no field test. Only 7b and 7f depend on
                    ' OSB_Collection values.
                    If InStr(";" & Codes, ";7a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7b;") > 0 And OSB_Collection("PBP_B7B_BENDESC_AMO_RC").Value & vbNullString <> "3" And OSB_Collection("PBP_B7B_BENDESC_AMO_OTHER").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";7b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7c;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7d;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7d;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7D;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7e;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7e;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7E;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7f;") > 0 And OSB_Collection("PBP_B7F_BENDESC_AMO_RF").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";7f;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7F;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7g;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7g;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7G;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7h;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7h;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7H;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7i;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7i;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7I;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7j;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7j;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7J;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";7k;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";7k;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B7K;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 8a through 9c, slots 25 to 29, are removed whenever present.
                    If InStr(";" & Codes, ";8a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";8a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B8A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";8b;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";8b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B8B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";9a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";9a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B9A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";9b;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";9b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B9B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";9c;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";9c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B9C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 9d, in slot 30, is the only code in section 9 that depends on a field.
                    If InStr(";" & Codes, ";9d;") > 0 And OSB_Collection("PBP_B9D_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";9d;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B9D;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";10a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";10a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B10A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";10b;") > 0 And OSB_Collection("PBP_B10B_BENDESC_AMO_PAL").Value & vbNullString <> "3" And OSB_Collection("PBP_B10B_BENDESC_AMO_AL").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";10b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B10B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";11a;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";11a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B11A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";11b;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";11b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B11B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";11c;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";11c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B11C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";12;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";12;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B12;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 13a to 13g each depend on one field of their own and occupy slots 37 to 43.
                    If InStr(";" & Codes, ";13a;") > 0 And OSB_Collection("PBP_B13A_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13b;") > 0 And OSB_Collection("PBP_B13B_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13c;") > 0 And OSB_Collection("PBP_B13C_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13d;") > 0 And OSB_Collection("PBP_B13D_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13d;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13D;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13e;") > 0 And OSB_Collection("PBP_B13E_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13e;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13E;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13f;") > 0 And OSB_Collection("PBP_B13F_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13f;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13F;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";13g;") > 0 And OSB_Collection("PBP_B13G_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";13g;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B13G;", local_click_gothit)
                    End If

                    ' Slot 44 is passed over with no test, so 14b is handed slot 45. Nothing in
                    ' this method removes a "14a" code.
                    gothit = gothit + 1

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";14b;") > 0 And OSB_Collection("PBP_B14B_BENDESC_RPE_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";14b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B14B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 14c, in slot 46, stays in the list if any one of these 22 fields holds "3".
                    If InStr(";" & Codes, ";14c;") > 0 And OSB_Collection("PBP_B14C_BENDESC_AMO_HEC").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_NTB").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_SC").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_MHC").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_EDM").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_TM").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_RAT").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_BSD").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_CS").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_ISA").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_PRS").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_MNT").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_IMR").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_RP").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_WIG").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_WM").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_AMO_AT").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_THP_MSG").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_ADCS").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_HBPC").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_IHSS").Value & vbNullString <> "3" And OSB_Collection("PBP_B14C_BENDESC_SCE").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";14c;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B14C;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";14d;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";14d;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B14D;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";14e;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";14e;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B14E;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";15;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";15;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B15;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 16a depends on four fields, and 16b below depends on seven. In each case all
                    ' of them must differ from "3".
                    If InStr(";" & Codes, ";16a;") > 0 And OSB_Collection("PBP_B16A_BENDESC_AMO_PC").Value & vbNullString <> "3" And OSB_Collection("PBP_B16A_BENDESC_AMO_FT").Value & vbNullString <> "3" And OSB_Collection("PBP_B16A_BENDESC_AMO_DX").Value & vbNullString <> "3" And OSB_Collection("PBP_B16A_BENDESC_AMO_OE").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";16a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B16A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";16b;") > 0 And OSB_Collection("PBP_B16B_BENDESC_AMO_ES").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_DS").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_RS").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_END").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_PERI").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_EXT").Value & vbNullString <> "3" And OSB_Collection("PBP_B16B_BENDESC_AMO_POO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";16b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B16B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";17a;") > 0 And OSB_Collection("PBP_B17A_BENDESC_AMO_REX").Value & vbNullString <> "3" And OSB_Collection("PBP_B17A_BENDESC_AMO_OTHER").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";17a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B17A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";17b;") > 0 And OSB_Collection("PBP_B17B_BENDESC_AMO_CL").Value & vbNullString <> "3" And OSB_Collection("PBP_B17B_BENDESC_AMO_EGI").Value & vbNullString <> "3" And OSB_Collection("PBP_B17B_BENDESC_AMO_EGS").Value & vbNullString <> "3" And OSB_Collection("PBP_B17B_BENDESC_AMO_EGF").Value & vbNullString <> "3" And OSB_Collection("PBP_B17B_BENDESC_AMO_UPG").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";17b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B17B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 18a depends on two fields and 18b on four; they take slots 54 and 55.
                    If InStr(";" & Codes, ";18a;") > 0 And OSB_Collection("PBP_B18A_BENDESC_AMO_RHT").Value & vbNullString <> "3" And OSB_Collection("PBP_B18A_BENDESC_AMO_FHA").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";18a;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B18A;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    If InStr(";" & Codes, ";18b;") > 0 And OSB_Collection("PBP_B18B_BENDESC_AMO_IE").Value & vbNullString <> "3" And OSB_Collection("PBP_B18B_BENDESC_AMO_OE").Value & vbNullString <> "3" And OSB_Collection("PBP_B18B_BENDESC_AMO_OTE").Value & vbNullString <> "3" And OSB_Collection("PBP_B18B_BENDESC_AMO_AT").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";18b;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B18B;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' 20 takes slot 56 and has no field test.
                    If InStr(";" & Codes, ";20;") > 0 Then
                        Codes = Mid(Replace(";" & Codes, ";20;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";B20;", local_click_gothit)
                    End If

                    gothit = gothit + 1
                    ' POS is the last category, in slot 57, and passes the marker ;CPOS;.
                    If InStr(";" & Codes, ";POS;") > 0 And OSB_Collection("PBP_C_POS_BENDESC_AMO").Value & vbNullString <> "3" Then
                        Codes = Mid(Replace(";" & Codes, ";POS;", ";"), 2)
                        UpdateWkbWkdArray(BW_Names, OSP_update_codes, gothit, local_update_array(0), ";CPOS;", local_click_gothit)
                    End If

                End If
                ' Compares against the text as stored, so only rows that lost at least one code
                ' are written. For example, "4a;5;" becoming "5;" is saved, while "4a;" left as it
                ' was is not.
                If Codes <> data_row("PBP_D_OPT_SECB_CATS") & vbNullString Then
                    local_gothit = 0
                    ' Worked example: "5;6;7;" splits into four pieces, so UBound is 3 and the
                    ' result is 1. "5;6;" gives 0. The value is overwritten for each changed row,
                    ' so only the last changed row's figure reaches the warning test.
                    local_gothit = UBound(Split(Codes, ";")) - 2
                    ' The update is limited to this row by the qid filter plus the row's
                    ' PBP_D_OPT_IDENTIFIER, with single quotes doubled.
                    Call basSilverPlatter.SaveSQLToDatabase(tabname, SQLString & " AND PBP_D_OPT_IDENTIFIER='" & Replace(data_row("PBP_D_OPT_IDENTIFIER") & vbNullString, "'", "''") & "'", "PBP_D_OPT_SECB_CATS", Codes)
                    ' A row left with no categories and no step-up benefits is deleted after its
                    ' emptied list has been saved. Each deletion is counted for the warning.
                    If Codes = vbNullString And data_row("PBP_D_OPT_OTHER_BENEFITS") & vbNullString = vbNullString Then
                        click_gothit = click_gothit + 1
                        ' Uses the same qid and identifier filter as the save above, so only this
                        ' row is removed.
                        Call Transaction.TransactionExecute(PublicDeclares.de_public.public_de_dataconn, "DELETE FROM " & tabname & SQLString & " AND PBP_D_OPT_IDENTIFIER='" & Replace(data_row("PBP_D_OPT_IDENTIFIER") & vbNullString, "'", "''") & "'")
                    End If
                End If

                data_row = Nothing
            Next i
            ' The warning depends on two things: at least one deleted row, or a positive figure
            ' from the last changed row. Rows that changed without meeting either condition
            ' produce no warning.
            If local_gothit > 0 Or click_gothit > 0 Then
                ' BW_Names holds whatever the UpdateWkbWkdArray calls left in it. wherefrom is
                ' passed through by reference.
                Call DisplayWarn(BW_Names, click_gothit, wherefrom, vbNullString)
            End If
        End If
        ' Reached only when no error occurred.
        ds.Dispose()
        Exit Sub
Err_Clear_Opt_Benefits:

        ' Shows Err.Description for any error raised after the handler was armed. The method then
        ' ends without processing the remaining rows.
        Call Share.MsgBox("An error occurred in clsOSB.Clear_wkd_Op_Benefits.  Please see your System Administrator." & vbNewLine & vbNewLine & "Error is:  " & Err.Description)
    End Sub


End Class
