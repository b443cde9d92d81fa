''' <summary>
''' Topic ids of the help file. Each value has to equal the id the help file gives that topic, so a
''' number cannot be changed here alone.
''' </summary>
Module basPBPHelp
    ''' <summary>
    ''' The 133 constants use every id from 1407 through 1539 exactly once. A repeated value would
    ''' send two names to one topic.
    ''' </summary>
    Public Const IDH_508compliance As Integer = 1434
    ''' <summary>
    ''' This id is one above IDH_viewmysysteminformation (1517), so the two system-information
    ''' topics sit side by side in the help file even though their names sort apart here.
    ''' </summary>
    Public Const IDH_accesssysteminformation As Integer = 1518
    Public Const IDH_additionalnotes As Integer = 1449
    ''' <summary>
    ''' Numeric suffixes only keep same-titled topics apart. Their ids are not in suffix order:
    ''' additionalnotes4 is 1467 but additionalnotes5 is 1522.
    ''' </summary>
    Public Const IDH_additionalnotes1 As Integer = 1453
    Public Const IDH_additionalnotes2 As Integer = 1457
    Public Const IDH_additionalnotes3 As Integer = 1463
    Public Const IDH_additionalnotes4 As Integer = 1467
    ''' <summary>
    ''' There is no description5 constant to pair with this one, and its id lies far beyond the
    ''' other additionalnotes ids.
    ''' </summary>
    Public Const IDH_additionalnotes5 As Integer = 1522
    Public Const IDH_begindataentry As Integer = 1432
    Public Const IDH_benefitdescriptions As Integer = 1529
    Public Const IDH_checkboxespickoneormore As Integer = 1437
    Public Const IDH_configurepbptooperateinanetworkenvironment As Integer = 1418
    Public Const IDH_contactinformation As Integer = 1527
    Public Const IDH_copyplanfrompreviousyear As Integer = 1479
    Public Const IDH_copyplanwithinthecurrentyear As Integer = 1478
    Public Const IDH_correctingdisplayproblems As Integer = 1534
    Public Const IDH_dataentryscreen As Integer = 1431
    Public Const IDH_datareport As Integer = 1491
    ''' <summary>
    ''' Each description id is followed by its additionalnotes id: 1448/1449, 1452/1453, 1456/1457
    ''' and 1466/1467. description3 (1460) and additionalnotes3 (1463) break the pattern, so never
    ''' compute one from the other.
    ''' </summary>
    Public Const IDH_description As Integer = 1448
    Public Const IDH_description1 As Integer = 1452
    Public Const IDH_description2 As Integer = 1456
    Public Const IDH_description3 As Integer = 1460
    Public Const IDH_description4 As Integer = 1466
    Public Const IDH_enhancedalternative As Integer = 1474
    ''' <summary>
    ''' exitpbp (1531) and exitpbpsoftware (1532) are separate topics. Choosing the wrong constant
    ''' still opens a valid topic, just the neighbouring one.
    ''' </summary>
    Public Const IDH_exitpbp As Integer = 1531
    Public Const IDH_exitpbpsoftware As Integer = 1532
    Public Const IDH_exitwithandwithoutvalidation As Integer = 1441
    Public Const IDH_exportplans As Integer = 1427
    Public Const IDH_generalhelp As Integer = 1526
    Public Const IDH_generalinstructionsforenteringdatainanotesfield As Integer = 1444
    Public Const IDH_glossary As Integer = 1539
    Public Const IDH_hardwaresoftwarerequirements As Integer = 1538
    Public Const IDH_historyreport As Integer = 1497
    ''' <summary>
    ''' Name order differs from id order here: importexport is 1426, exportplans 1427,
    ''' step1enterpathtoexportfilelocation 1428 and importplans 1429.
    ''' </summary>
    Public Const IDH_importplans As Integer = 1429
    Public Const IDH_importexport As Integer = 1426
    Public Const IDH_ineachvbidpackagewithineachrxphaseofthebenefittheplanmust As Integer = 1475
    ''' <summary>
    ''' installpbpandlogin (1409) comes before installpbp (1410) by id, although the longer name
    ''' sorts after it.
    ''' </summary>
    Public Const IDH_installpbp As Integer = 1410
    Public Const IDH_installpbpandlogin As Integer = 1409
    ''' <summary>
    ''' installationpart1 and installationpart2 are consecutive ids, 1412 and 1413.
    ''' </summary>
    Public Const IDH_installationpart1 As Integer = 1412
    Public Const IDH_installationpart2 As Integer = 1413
    Public Const IDH_instructionsforuninstallingpbp As Integer = 1536
    Public Const IDH_introduction As Integer = 1407
    ''' <summary>
    ''' introduction1 (1419) and introduction2 (1504) sit far apart, so ids cannot be predicted from
    ''' names.
    ''' </summary>
    Public Const IDH_introduction1 As Integer = 1419
    Public Const IDH_introduction2 As Integer = 1504
    Public Const IDH_logintothepbp As Integer = 1414
    Public Const IDH_longtermcarepharmacycostshares As Integer = 1472
    Public Const IDH_mailordercostsharing As Integer = 1471
    Public Const IDH_mandatoryoptionalfields As Integer = 1442
    Public Const IDH_multipleselectlistboxes As Integer = 1439
    ''' <summary>
    ''' Unlike the additionalnotes series, these ids rise with the suffix: 1411, then 1450 up to
    ''' 1496. The gaps vary from 2 to 38, so the next id cannot be worked out from the last one.
    ''' </summary>
    Public Const IDH_newfor2019 As Integer = 1411
    Public Const IDH_newfor20191 As Integer = 1450
    Public Const IDH_newfor20192 As Integer = 1454
    Public Const IDH_newfor20193 As Integer = 1458
    Public Const IDH_newfor20194 As Integer = 1464
    Public Const IDH_newfor20195 As Integer = 1476
    Public Const IDH_newfor20196 As Integer = 1480
    Public Const IDH_newfor20197 As Integer = 1482
    Public Const IDH_newfor20198 As Integer = 1496
    Public Const IDH_notes As Integer = 1443
    Public Const IDH_optionalsupplementalpackages As Integer = 1462
    Public Const IDH_outofnetworkpharmacycostshares As Integer = 1470
    ''' <summary>
    ''' patchhistoryreport (1502), historyreport (1497) and viewthehistoryofactivityforaplan (1519)
    ''' are three distinct topics despite similar names.
    ''' </summary>
    Public Const IDH_patchhistoryreport As Integer = 1502
    Public Const IDH_pbphelp As Integer = 1525
    Public Const IDH_pbpxmlreport As Integer = 1498
    Public Const IDH_performdataentry As Integer = 1430
    Public Const IDH_pharmacynetworkcomponentsonthegeneral1screen As Integer = 1468
    Public Const IDH_planbenefitpackagepbp As Integer = 1408
    Public Const IDH_planpremiumandpartbpremiumreduction As Integer = 1461
    Public Const IDH_printscreen As Integer = 1440
    Public Const IDH_radiobuttonspickone As Integer = 1436
    ''' <summary>
    ''' resetloginstatus (1514) and resetopenstatus (1509) are each preceded by their viewreset
    ''' topic: 1512 and 1507.
    ''' </summary>
    Public Const IDH_resetloginstatus As Integer = 1514
    Public Const IDH_resetopenstatus As Integer = 1509
    Public Const IDH_servicecategorysubcategorydescriptions As Integer = 1530
    Public Const IDH_setuptheautomaticbackupfunction As Integer = 1415
    Public Const IDH_sharepbpwithusersoutsidemynetwork As Integer = 1425
    Public Const IDH_speech As Integer = 1435
    Public Const IDH_standardretailcostsharing As Integer = 1469
    Public Const IDH_standardpreferredcostsharingbothretailandmailorder As Integer = 1473
    ''' <summary>
    ''' The step10 upload topic and its sub-steps a through e are the one run of consecutive ids,
    ''' 1484 to 1489.
    ''' </summary>
    Public Const IDH_step10upload As Integer = 1484
    Public Const IDH_step10aclickonuploadtab As Integer = 1485
    Public Const IDH_step10bclickupload As Integer = 1486
    Public Const IDH_step10cuploadfileinthehpms As Integer = 1487
    Public Const IDH_step10dclosebrowser As Integer = 1488
    Public Const IDH_step10eenterconfirmationnumber As Integer = 1489
    ''' <summary>
    ''' Several separate procedures each have their own step1 topic. The step number in a name says
    ''' nothing about its id.
    ''' </summary>
    Public Const IDH_step1accessthereportsfunction As Integer = 1492
    ''' <summary>
    ''' This export-path step sits by id between exportplans (1427) and importplans (1429), not with
    ''' the other step1 topics.
    ''' </summary>
    Public Const IDH_step1enterpathtoexportfilelocation As Integer = 1428
    Public Const IDH_step1selectpathsmenuoption As Integer = 1416
    ''' <summary>
    ''' These are different topics: selectacontractnumber (1446) belongs to the bid steps, while
    ''' selectacontractnumberandplan (1499) lies near the XML report topics.
    ''' </summary>
    Public Const IDH_step1selectacontractnumber As Integer = 1446
    Public Const IDH_step1selectacontractnumberandplan As Integer = 1499
    Public Const IDH_step1selectdatahistoryreportmenuoption As Integer = 1520
    Public Const IDH_step1selectplanmaintenancemenuoption As Integer = 1510
    Public Const IDH_step1selectusermaintenancemenuoption As Integer = 1515
    Public Const IDH_step1setupsuperuserinstallation As Integer = 1420
    Public Const IDH_step1updateplaninformationinthehpms As Integer = 1505
    ''' <summary>
    ''' step2accessthereportsfunction (1500) shares its title with step1accessthereportsfunction
    ''' (1492). Pick the constant by step number, because the two ids are far apart.
    ''' </summary>
    Public Const IDH_step2accessthereportsfunction As Integer = 1500
    ''' <summary>
    ''' The bid-submission steps rise with step number: stepstocompleteandsubmittheplanbid 1445,
    ''' then steps 1 through 10 at 1446, 1447, 1451, 1455, 1459, 1465, 1477, 1481, 1483 and 1484.
    ''' </summary>
    Public Const IDH_step2completesectiona As Integer = 1447
    Public Const IDH_step2movedatabases As Integer = 1421
    Public Const IDH_step2resetausersloggedinstatus As Integer = 1516
    Public Const IDH_step2resetopenplans As Integer = 1511
    Public Const IDH_step2selectcontractplanidnumbers As Integer = 1493
    Public Const IDH_step2specifylocation As Integer = 1417
    Public Const IDH_step2updateplaninformationonyourcomputer As Integer = 1506
    Public Const IDH_step2viewtheplanhistorydisplayscreen As Integer = 1521
    Public Const IDH_step3completesectionb As Integer = 1451
    Public Const IDH_step3createdataentryusers As Integer = 1422
    Public Const IDH_step3selectsectionsandservicecategories As Integer = 1494
    Public Const IDH_step3viewthepbpxmlreport As Integer = 1501
    ''' <summary>
    ''' The network setup steps run 1420 through 1424 for step1setupsuperuserinstallation through
    ''' step5setupdataentryuserinstallation, with assignplans at 1423 and
    ''' setupdataentryuserinstallation at 1424.
    ''' </summary>
    Public Const IDH_step4assignplanstodataentryusers As Integer = 1423
    Public Const IDH_step4completesectionc As Integer = 1455
    Public Const IDH_step4producedatareport As Integer = 1495
    Public Const IDH_step5completesectiond As Integer = 1459
    Public Const IDH_step5setupdataentryuserinstallation As Integer = 1424
    Public Const IDH_step6completemedicarerxdrugssection As Integer = 1465
    ''' <summary>
    ''' step7copyplan (1477) comes just before copyplanwithinthecurrentyear (1478) and
    ''' copyplanfrompreviousyear (1479), so its sub-topics follow it by id.
    ''' </summary>
    Public Const IDH_step7copyplan As Integer = 1477
    Public Const IDH_step8completebptworksheets As Integer = 1481
    Public Const IDH_step9bptpbpvalidation As Integer = 1483
    Public Const IDH_stepstocompleteandsubmittheplanbid As Integer = 1445
    Public Const IDH_textboxes As Integer = 1438
    Public Const IDH_troubleshootingandreference As Integer = 1533
    Public Const IDH_uninstallpbp As Integer = 1535
    Public Const IDH_updateplaninformationinthehpms As Integer = 1503
    Public Const IDH_usefulinformation As Integer = 1537
    ''' <summary>
    ''' Constants are listed roughly alphabetically by name, not by id, so look a topic up by name.
    ''' </summary>
    Public Const IDH_userpreferences As Integer = 1433
    ''' <summary>
    ''' variablehelp (1528) lies between contactinformation (1527) and benefitdescriptions (1529),
    ''' inside the block that starts at pbphelp (1525).
    ''' </summary>
    Public Const IDH_variablehelp As Integer = 1528
    Public Const IDH_viewincompleteplans As Integer = 1524
    ''' <summary>
    ''' viewloggedinusers (1513) sits between viewresetloggedinusersfunction (1512) and
    ''' resetloginstatus (1514).
    ''' </summary>
    Public Const IDH_viewloggedinusers As Integer = 1513
    Public Const IDH_viewmysysteminformation As Integer = 1517
    ''' <summary>
    ''' viewopenplans (1508) sits between viewresetopenplans (1507) and resetopenstatus (1509), so
    ''' each view topic is adjacent to its reset topic.
    ''' </summary>
    Public Const IDH_viewopenplans As Integer = 1508
    Public Const IDH_viewreports As Integer = 1490
    Public Const IDH_viewthehistoryofactivityforaplan As Integer = 1519
    Public Const IDH_viewthestatusofmydataentry As Integer = 1523
    Public Const IDH_viewresetloggedinusersfunction As Integer = 1512
    ''' <summary>
    ''' These last two constants break the rough name order, so a new constant cannot be placed by
    ''' scanning for its alphabetical neighbours alone. Check its id against every existing value
    ''' first.
    ''' </summary>
    Public Const IDH_viewresetopenplans As Integer = 1507
End Module
