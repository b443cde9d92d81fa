''' <summary>
''' Holds one plan's values read from a database row. Every field is a string.
''' </summary>
Public Class clsPlan

    'plan information variables
    'abstract plan variables
    Public Property QID As String
    Public ContractID As String
    Public PlanID As String
    Public SegmentID As String
    Public NetworkFlag As String
    Public PlanType As String
    Public EGWP As String
    Public Contract_PartD_Flag As String   ' log for both RX and NX --- CANNOT be nothing
    Public PLATINO_FLAG As String   ' log for both RX and NX --- CANNOT be nothing
    Public PLATINO_YN As String   ' log for both RX and NX --- CAN be nothing
    Public StandardBid_B As String  ' log --- CAN be nothing
    Public StandardBid_C As String  ' log --- CAN be nothing
    Public StandardBid_D As String  ' log --- CAN be nothing
    'special needs
    Public SpecialNeedsFlag As String   'log
    Public SpecialNeedsType As String
    'MCRE
    Public VBID_Indicator As String  'Value Based Insurance Design
    Public PlanName As String
    Public PartD_YN As String
    Public PartD_Type As String
    Public PBP_C_POS_BENDESC_AMO As String
    Public PlanAssignedUser As String
    Public PlanCovCrit As String
    Public AuthCats_B As String
    Public RefCats_B As String
    Public AuthCats_C As String
    Public RefCats_C As String
    Public TieringCats_MC As String
    Public TieringCats_NMC As String
    'CMC only
    Public PlanData As DataRow

    'from PBP3.4
    Public PlanOptions As Collection 'collection of available options, standard by default

    Public Sub New(ByVal row As DataRow)

        'fill the variables by field name and validate
        Dim SQLCols As DataColumnCollection = row.Table.Columns
        With row
            ' Appending vbNullString turns DBNull into an empty string, so CStr does not throw on
            ' a null value. A missing column still throws here and fails the constructor.
            Me.QID = CStr(.Item("PBP_A_SQUISH_ID") & vbNullString)
            Me.ContractID = CStr(.Item("PBP_A_CONTRACT_NUMBER") & vbNullString)
            Me.PlanID = CStr(.Item("PBP_A_PLAN_IDENTIFIER") & vbNullString)
            Me.SegmentID = CStr(.Item("PBP_A_SEGMENT_ID") & vbNullString)
            Me.NetworkFlag = CStr(.Item("pbp_a_network_flag") & vbNullString)
            Me.PlanType = CStr(.Item("pbp_a_plan_type") & vbNullString)
            Me.EGWP = CStr(.Item("pbp_a_eghp_yn") & vbNullString)
            Me.Contract_PartD_Flag = CStr(.Item("pbp_a_contract_partd_flag") & vbNullString)

            Me.PLATINO_FLAG = CStr(.Item("PBP_A_PLATINO_FLAG") & vbNullString)

            Me.PlanName = CStr(.Item("PBP_A_PLAN_NAME") & vbNullString)
            Me.SpecialNeedsFlag = CStr(.Item("PBP_A_SPECIAL_NEED_FLAG") & vbNullString)
            Me.SpecialNeedsType = CStr(.Item("PBP_A_SPECIAL_NEED_PLAN_TYPE") & vbNullString)

            Try
                ' Optional column, checked by name. Rows without it leave PartD_YN as Nothing, not
                ' an empty string.
                If SQLCols.Contains("MRX_DRUG_BEN_YN") Then
                    Me.PartD_YN = CStr(.Item("MRX_DRUG_BEN_YN") & vbNullString)
                End If
            Catch

            End Try

            Try
                ' Not checked with Contains. A missing column is swallowed and VBID_Indicator
                ' stays Nothing.
                Me.VBID_Indicator = CStr(.Item("PBP_A_VBID_INDICATOR") & vbNullString)

            Catch

            End Try

            Try
                ' Only the B bid column is checked. If a later column is absent, fields set before
                ' the throw keep their values and the rest stay Nothing.
                If SQLCols.Contains("PBP_A_FFS_BID_B_YN") Then
                    Me.StandardBid_B = CStr(.Item("PBP_A_FFS_BID_B_YN") & vbNullString)
                    Me.StandardBid_C = CStr(.Item("PBP_A_FFS_BID_C_YN") & vbNullString)
                    Me.StandardBid_D = CStr(.Item("PBP_A_FFS_BID_D_YN") & vbNullString)
                    Me.PlanAssignedUser = CStr(.Item("ABSTRAID") & vbNullString)
                    Me.PlanCovCrit = CStr(.Item("PBP_A_BEN_COV") & vbNullString)
                    Me.PLATINO_YN = CStr(.Item("PBP_A_PLATINO_YN") & vbNullString)
                    Me.AuthCats_B = CStr(.Item("PBP_A_FFS_BID_B_AUTH_CATS") & vbNullString)
                    Me.RefCats_B = CStr(.Item("PBP_A_FFS_BID_B_REF_CATS") & vbNullString)
                    Me.AuthCats_C = CStr(.Item("PBP_A_FFS_BID_C_AUTH_CATS") & vbNullString)
                    Me.RefCats_C = CStr(.Item("PBP_A_FFS_BID_C_REF_CATS") & vbNullString)
                    Me.TieringCats_MC = CStr(.Item("PBP_A_TIER_MC_BENDESC_CATS") & vbNullString)
                    Me.TieringCats_NMC = CStr(.Item("PBP_A_TIER_NMC_BENDESC_CATS") & vbNullString)

                End If
            Catch

            End Try


        End With

        Try

            ' Keeps the row reference, so later edits to the row show through PlanData.
            Me.PlanData = row

        Catch ex As Exception
        End Try


    End Sub
    'Standard Bid data only exists in a table created just for standard billers
    Public Sub TryFillStandardBidData()
        'fill the standard bid information if it exists.
        Try
            ' Nothing and an empty string both equal vbNullString in VB, so a null bid value read
            ' from the row also triggers this reload.
            If Me.StandardBid_B = vbNullString Then
                'in our standard table. Get data
                Using rsBIDInfo As DataTable = Transaction.OpenRecordset(String.Format("select * from pbp where qid = '{0}'", Replace(Me.QID, "'", "''")), PBPDataConn, Nothing).Tables(0)
                    ' With no matching row, the fields stay unchanged. PlanAssignedUser,
                    ' PlanCovCrit and PLATINO_YN are never filled here.
                    If rsBIDInfo.Rows.Count > 0 Then
                        ' Only the first matching row is used.
                        With rsBIDInfo.Rows(0)

                            Me.StandardBid_B = .Item("PBP_A_FFS_BID_B_YN") & vbNullString
                            Me.StandardBid_C = .Item("PBP_A_FFS_BID_C_YN") & vbNullString
                            Me.StandardBid_D = .Item("PBP_A_FFS_BID_D_YN") & vbNullString

                            Me.AuthCats_B = .Item("PBP_A_FFS_BID_B_AUTH_CATS") & vbNullString
                            Me.RefCats_B = .Item("PBP_A_FFS_BID_B_REF_CATS") & vbNullString
                            Me.AuthCats_C = .Item("PBP_A_FFS_BID_C_AUTH_CATS") & vbNullString
                            Me.RefCats_C = .Item("PBP_A_FFS_BID_C_REF_CATS") & vbNullString

                            Me.TieringCats_MC = .Item("PBP_A_TIER_MC_BENDESC_CATS") & vbNullString
                            Me.TieringCats_NMC = .Item("PBP_A_TIER_NMC_BENDESC_CATS") & vbNullString

                        End With
                    End If
                End Using  'from pbp table data
            End If 'bid B is nothing

        Catch

        End Try

    End Sub

End Class
