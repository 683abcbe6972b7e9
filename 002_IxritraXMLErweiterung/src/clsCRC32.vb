''' <summary>
''' Reversibly scrambles a string. EncodeString puts one random character in front of the text and
''' shifts every following character by a key taken from the encoded character before it;
''' DecodeString undoes the shifts and drops that first character. Each key comes from UpdateCRC32,
''' which divides an entry of one 256-entry table by the entry at the same index in the other table,
''' so it depends on a single byte and not on a running total. The constructor fills both tables, so
''' the tables are ready as soon as an instance exists. Because the first character is random, the
''' same input gives different output from call to call, yet decoding needs nothing but the encoded
''' string.
''' </summary>
Friend Class clsCRC32

  'CRC32-Hashtabelle
  'Kann zum Beispiel zur Generierung
  'von Prüfsummen verwendet werden.
  'Beschreibung Klasse:
  'Kodiert einen String über den CRC32-Algorithmus
  'und dekodiert auch wieder.


  Private m_CRC32(255) As Integer
  ''' <summary>
  ''' Divisors paired index by index with m_CRC32 in UpdateCRC32. All 256 are nonzero and rise from
  ''' 3 to 1621, so that division never divides by zero and each quotient stays inside the Integer
  ''' range.
  ''' </summary>
  Private m_PrimTable(255) As Short

  ''' <summary>
  ''' Keeps only the low eight bits, so any Integer wraps onto 0 to 255 modulo 256; negative values
  ''' wrap too, for example -3 And 255 gives 253. Expression has no declared type, so it is taken as
  ''' Object and the And is resolved at run time.
  ''' </summary>
  Private Function cByt(ByRef Expression) As Byte

    cByt = Expression And 255

  End Function

  ''' <summary>
  ''' Fills both lookup tables once from the constructor, before UpdateCRC32 can read them. Index n
  ''' of m_CRC32 belongs with index n of m_PrimTable, so an entry moved in one table must move in
  ''' the other too.
  ''' </summary>
  Private Sub Class_Initialize_Renamed()

    m_CRC32(0) = 1996959894 : m_CRC32(1) = -301047508 : m_CRC32(2) = -1727442502 : m_CRC32(3) = 124634137
    m_CRC32(4) = 1886057615 : m_CRC32(5) = -379345611 : m_CRC32(6) = -1637575261 : m_CRC32(7) = 249268274
    m_CRC32(8) = 2044508324 : m_CRC32(9) = -522852066 : m_CRC32(10) = -1747789432 : m_CRC32(11) = 162941995
    m_CRC32(12) = 2125561021 : m_CRC32(13) = -407360249 : m_CRC32(14) = -1866523247 : m_CRC32(15) = 498536548
    m_CRC32(16) = 1789927666 : m_CRC32(17) = -205950648 : m_CRC32(18) = -2067906082 : m_CRC32(19) = 450548861
    m_CRC32(20) = 1843258603 : m_CRC32(21) = -187386543 : m_CRC32(22) = -2083289657 : m_CRC32(23) = 325883990
    m_CRC32(24) = 1684777152 : m_CRC32(25) = -43845254 : m_CRC32(26) = -1973040660 : m_CRC32(27) = 335633487
    m_CRC32(28) = 1661365465 : m_CRC32(29) = -99664541 : m_CRC32(30) = -1928851979 : m_CRC32(31) = 997073096
    m_CRC32(32) = 1281953886 : m_CRC32(33) = -715111964 : m_CRC32(34) = -1570279054 : m_CRC32(35) = 1006888145
    m_CRC32(36) = 1258607687 : m_CRC32(37) = -770865667 : m_CRC32(38) = -1526024853 : m_CRC32(39) = 901097722
    m_CRC32(40) = 1119000684 : m_CRC32(41) = -608450090 : m_CRC32(42) = -1396901568 : m_CRC32(43) = 853044451
    m_CRC32(44) = 1172266101 : m_CRC32(45) = -589951537 : m_CRC32(46) = -1412350631 : m_CRC32(47) = 651767980
    m_CRC32(48) = 1373503546 : m_CRC32(49) = -925412992 : m_CRC32(50) = -1076862698 : m_CRC32(51) = 565507253
    m_CRC32(52) = 1454621731 : m_CRC32(53) = -809855591 : m_CRC32(54) = -1195530993 : m_CRC32(55) = 671266974
    m_CRC32(56) = 1594198024 : m_CRC32(57) = -972236366 : m_CRC32(58) = -1324619484 : m_CRC32(59) = 795835527
    m_CRC32(60) = 1483230225 : m_CRC32(61) = -1050600021 : m_CRC32(62) = -1234817731 : m_CRC32(63) = 1994146192
    m_CRC32(64) = 31158534 : m_CRC32(65) = -1731059524 : m_CRC32(66) = -271249366 : m_CRC32(67) = 1907459465
    m_CRC32(68) = 112637215 : m_CRC32(69) = -1614814043 : m_CRC32(70) = -390540237 : m_CRC32(71) = 2013776290
    m_CRC32(72) = 251722036 : m_CRC32(73) = -1777751922 : m_CRC32(74) = -519137256 : m_CRC32(75) = 2137656763
    m_CRC32(76) = 141376813 : m_CRC32(77) = -1855689577 : m_CRC32(78) = -429695999 : m_CRC32(79) = 1802195444
    m_CRC32(80) = 476864866 : m_CRC32(81) = -2056965928 : m_CRC32(82) = -228458418 : m_CRC32(83) = 1812370925
    m_CRC32(84) = 453092731 : m_CRC32(85) = -2113342271 : m_CRC32(86) = -183516073 : m_CRC32(87) = 1706088902
    m_CRC32(88) = 314042704 : m_CRC32(89) = -1950435094 : m_CRC32(90) = -54949764 : m_CRC32(91) = 1658658271
    m_CRC32(92) = 366619977 : m_CRC32(93) = -1932296973 : m_CRC32(94) = -69972891 : m_CRC32(95) = 1303535960
    m_CRC32(96) = 984961486 : m_CRC32(97) = -1547960204 : m_CRC32(98) = -725929758 : m_CRC32(99) = 1256170817
    m_CRC32(100) = 1037604311 : m_CRC32(101) = -1529756563 : m_CRC32(102) = -740887301
    m_CRC32(103) = 1131014506 : m_CRC32(104) = 879679996 : m_CRC32(105) = -1385723834 : m_CRC32(106) = -631195440
    m_CRC32(107) = 1141124467 : m_CRC32(108) = 855842277 : m_CRC32(109) = -1442165665 : m_CRC32(110) = -586318647
    m_CRC32(111) = 1342533948 : m_CRC32(112) = 654459306 : m_CRC32(113) = -1106571248 : m_CRC32(114) = -921952122
    m_CRC32(115) = 1466479909 : m_CRC32(116) = 544179635 : m_CRC32(117) = -1184443383 : m_CRC32(118) = -832445281
    m_CRC32(119) = 1591671054 : m_CRC32(120) = 702138776 : m_CRC32(121) = -1328506846 : m_CRC32(122) = -942167884
    m_CRC32(123) = 1504918807 : m_CRC32(124) = 783551873 : m_CRC32(125) = -1212326853 : m_CRC32(126) = -1061524307
    m_CRC32(127) = -306674912 : m_CRC32(128) = -1698712650 : m_CRC32(129) = 62317068 : m_CRC32(130) = 1957810842
    m_CRC32(131) = -355121351 : m_CRC32(132) = -1647151185 : m_CRC32(133) = 81470997 : m_CRC32(134) = 1943803523
    m_CRC32(135) = -480048366 : m_CRC32(136) = -1805370492 : m_CRC32(137) = 225274430 : m_CRC32(138) = 2053790376
    m_CRC32(139) = -468791541 : m_CRC32(140) = -1828061283 : m_CRC32(141) = 167816743 : m_CRC32(142) = 2097651377
    m_CRC32(143) = -267414716 : m_CRC32(144) = -2029476910 : m_CRC32(145) = 503444072 : m_CRC32(146) = 1762050814
    m_CRC32(147) = -144550051 : m_CRC32(148) = -2140837941 : m_CRC32(149) = 426522225 : m_CRC32(150) = 1852507879
    m_CRC32(151) = -19653770 : m_CRC32(152) = -1982649376 : m_CRC32(153) = 282753626 : m_CRC32(154) = 1742555852
    m_CRC32(155) = -105259153 : m_CRC32(156) = -1900089351 : m_CRC32(157) = 397917763 : m_CRC32(158) = 1622183637
    m_CRC32(159) = -690576408 : m_CRC32(160) = -1580100738 : m_CRC32(161) = 953729732 : m_CRC32(162) = 1340076626
    m_CRC32(163) = -776247311 : m_CRC32(164) = -1497606297 : m_CRC32(165) = 1068828381 : m_CRC32(166) = 1219638859
    m_CRC32(167) = -670225446 : m_CRC32(168) = -1358292148 : m_CRC32(169) = 906185462 : m_CRC32(170) = 1090812512
    m_CRC32(171) = -547295293 : m_CRC32(172) = -1469587627 : m_CRC32(173) = 829329135 : m_CRC32(174) = 1181335161
    m_CRC32(175) = -882789492 : m_CRC32(176) = -1134132454 : m_CRC32(177) = 628085408 : m_CRC32(178) = 1382605366
    m_CRC32(179) = -871598187 : m_CRC32(180) = -1156888829 : m_CRC32(181) = 570562233 : m_CRC32(182) = 1426400815
    m_CRC32(183) = -977650754 : m_CRC32(184) = -1296233688 : m_CRC32(185) = 733239954 : m_CRC32(186) = 1555261956
    m_CRC32(187) = -1026031705 : m_CRC32(188) = -1244606671 : m_CRC32(189) = 752459403 : m_CRC32(190) = 1541320221
    m_CRC32(191) = -1687895376 : m_CRC32(192) = -328994266 : m_CRC32(193) = 1969922972 : m_CRC32(194) = 40735498
    m_CRC32(195) = -1677130071 : m_CRC32(196) = -351390145 : m_CRC32(197) = 1913087877
    m_CRC32(198) = 83908371 : m_CRC32(199) = -1782625662 : m_CRC32(200) = -491226604 : m_CRC32(201) = 2075208622
    m_CRC32(202) = 213261112 : m_CRC32(203) = -1831694693 : m_CRC32(204) = -438977011
    m_CRC32(205) = 2094854071 : m_CRC32(206) = 198958881 : m_CRC32(207) = -2032938284 : m_CRC32(208) = -237706686
    m_CRC32(209) = 1759359992 : m_CRC32(210) = 534414190 : m_CRC32(211) = -2118248755
    m_CRC32(212) = -155638181 : m_CRC32(213) = 1873836001 : m_CRC32(214) = 414664567 : m_CRC32(215) = -2012718362
    m_CRC32(216) = -15766928 : m_CRC32(217) = 1711684554 : m_CRC32(218) = 285281116 : m_CRC32(219) = -1889165569
    m_CRC32(220) = -127750551 : m_CRC32(221) = 1634467795 : m_CRC32(222) = 376229701 : m_CRC32(223) = -1609899400
    m_CRC32(224) = -686959890 : m_CRC32(225) = 1308918612 : m_CRC32(226) = 956543938
    m_CRC32(227) = -1486412191 : m_CRC32(228) = -799009033 : m_CRC32(229) = 1231636301
    m_CRC32(230) = 1047427035 : m_CRC32(231) = -1362007478 : m_CRC32(232) = -640263460 : m_CRC32(233) = 1088359270
    m_CRC32(234) = 936918000 : m_CRC32(235) = -1447252397 : m_CRC32(236) = -558129467 : m_CRC32(237) = 1202900863
    m_CRC32(238) = 817233897 : m_CRC32(239) = -1111625188 : m_CRC32(240) = -893730166 : m_CRC32(241) = 1404277552
    m_CRC32(242) = 615818150 : m_CRC32(243) = -1160759803 : m_CRC32(244) = -841546093 : m_CRC32(245) = 1423857449
    m_CRC32(246) = 601450431 : m_CRC32(247) = -1285129682 : m_CRC32(248) = -1000256840 : m_CRC32(249) = 1567103746
    m_CRC32(250) = 711928724 : m_CRC32(251) = -1274298825 : m_CRC32(252) = -1022587231 : m_CRC32(253) = 1510334235
    m_CRC32(254) = 755167117 : m_CRC32(255) = 1515151743

    m_PrimTable(0) = 3 : m_PrimTable(1) = 5 : m_PrimTable(2) = 7 : m_PrimTable(3) = 11 : m_PrimTable(4) = 13
    m_PrimTable(5) = 17 : m_PrimTable(6) = 19 : m_PrimTable(7) = 23 : m_PrimTable(8) = 29 : m_PrimTable(9) = 31
    m_PrimTable(10) = 37 : m_PrimTable(11) = 41 : m_PrimTable(12) = 43 : m_PrimTable(13) = 47 : m_PrimTable(14) = 53
    m_PrimTable(15) = 59 : m_PrimTable(16) = 61 : m_PrimTable(17) = 67 : m_PrimTable(18) = 71 : m_PrimTable(19) = 73
    m_PrimTable(20) = 79 : m_PrimTable(21) = 83 : m_PrimTable(22) = 89 : m_PrimTable(23) = 97 : m_PrimTable(24) = 101
    m_PrimTable(25) = 103 : m_PrimTable(26) = 107 : m_PrimTable(27) = 109 : m_PrimTable(28) = 113 : m_PrimTable(29) = 127
    m_PrimTable(30) = 131 : m_PrimTable(31) = 137 : m_PrimTable(32) = 139 : m_PrimTable(33) = 149 : m_PrimTable(34) = 151
    m_PrimTable(35) = 157 : m_PrimTable(36) = 163 : m_PrimTable(37) = 167 : m_PrimTable(38) = 173 : m_PrimTable(39) = 179
    m_PrimTable(40) = 181 : m_PrimTable(41) = 191 : m_PrimTable(42) = 193 : m_PrimTable(43) = 197 : m_PrimTable(44) = 199
    m_PrimTable(45) = 211 : m_PrimTable(46) = 223 : m_PrimTable(47) = 227 : m_PrimTable(48) = 229 : m_PrimTable(49) = 233
    m_PrimTable(50) = 239 : m_PrimTable(51) = 241 : m_PrimTable(52) = 251 : m_PrimTable(53) = 257 : m_PrimTable(54) = 263
    m_PrimTable(55) = 269 : m_PrimTable(56) = 271 : m_PrimTable(57) = 277 : m_PrimTable(58) = 281 : m_PrimTable(59) = 283
    m_PrimTable(60) = 293 : m_PrimTable(61) = 307 : m_PrimTable(62) = 311 : m_PrimTable(63) = 313 : m_PrimTable(64) = 317
    m_PrimTable(65) = 331 : m_PrimTable(66) = 337 : m_PrimTable(67) = 347 : m_PrimTable(68) = 349 : m_PrimTable(69) = 353
    m_PrimTable(70) = 359 : m_PrimTable(71) = 367 : m_PrimTable(72) = 373 : m_PrimTable(73) = 379 : m_PrimTable(74) = 383
    m_PrimTable(75) = 389 : m_PrimTable(76) = 397 : m_PrimTable(77) = 401 : m_PrimTable(78) = 409 : m_PrimTable(79) = 419
    m_PrimTable(80) = 421 : m_PrimTable(81) = 431 : m_PrimTable(82) = 433 : m_PrimTable(83) = 439 : m_PrimTable(84) = 443
    m_PrimTable(85) = 449 : m_PrimTable(86) = 457 : m_PrimTable(87) = 461 : m_PrimTable(88) = 463 : m_PrimTable(89) = 467
    m_PrimTable(90) = 479 : m_PrimTable(91) = 487 : m_PrimTable(92) = 491 : m_PrimTable(93) = 499 : m_PrimTable(94) = 503
    m_PrimTable(95) = 509 : m_PrimTable(96) = 521 : m_PrimTable(97) = 523 : m_PrimTable(98) = 541 : m_PrimTable(99) = 547
    m_PrimTable(100) = 557 : m_PrimTable(101) = 563 : m_PrimTable(102) = 569 : m_PrimTable(103) = 571 : m_PrimTable(104) = 577
    m_PrimTable(105) = 587 : m_PrimTable(106) = 593 : m_PrimTable(107) = 599 : m_PrimTable(108) = 601 : m_PrimTable(109) = 607
    m_PrimTable(110) = 613 : m_PrimTable(111) = 617 : m_PrimTable(112) = 619 : m_PrimTable(113) = 631 : m_PrimTable(114) = 641
    m_PrimTable(115) = 643 : m_PrimTable(116) = 647 : m_PrimTable(117) = 653 : m_PrimTable(118) = 659 : m_PrimTable(119) = 661
    m_PrimTable(120) = 673 : m_PrimTable(121) = 677 : m_PrimTable(122) = 683 : m_PrimTable(123) = 691 : m_PrimTable(124) = 701
    m_PrimTable(125) = 709 : m_PrimTable(126) = 719 : m_PrimTable(127) = 727 : m_PrimTable(128) = 733 : m_PrimTable(129) = 739
    m_PrimTable(130) = 743 : m_PrimTable(131) = 751 : m_PrimTable(132) = 757 : m_PrimTable(133) = 761 : m_PrimTable(134) = 769
    m_PrimTable(135) = 773 : m_PrimTable(136) = 787 : m_PrimTable(137) = 797 : m_PrimTable(138) = 809 : m_PrimTable(139) = 811
    m_PrimTable(140) = 821 : m_PrimTable(141) = 823 : m_PrimTable(142) = 827 : m_PrimTable(143) = 829 : m_PrimTable(144) = 839
    m_PrimTable(145) = 853 : m_PrimTable(146) = 857 : m_PrimTable(147) = 859 : m_PrimTable(148) = 863 : m_PrimTable(149) = 877
    m_PrimTable(150) = 881 : m_PrimTable(151) = 883 : m_PrimTable(152) = 887 : m_PrimTable(153) = 907 : m_PrimTable(154) = 911
    m_PrimTable(155) = 919 : m_PrimTable(156) = 929 : m_PrimTable(157) = 937 : m_PrimTable(158) = 941 : m_PrimTable(159) = 947
    m_PrimTable(160) = 953 : m_PrimTable(161) = 967 : m_PrimTable(162) = 971 : m_PrimTable(163) = 977 : m_PrimTable(164) = 983
    m_PrimTable(165) = 991 : m_PrimTable(166) = 997 : m_PrimTable(167) = 1009 : m_PrimTable(168) = 1013 : m_PrimTable(169) = 1019
    m_PrimTable(170) = 1021 : m_PrimTable(171) = 1031 : m_PrimTable(172) = 1033 : m_PrimTable(173) = 1039 : m_PrimTable(174) = 1049
    m_PrimTable(175) = 1051 : m_PrimTable(176) = 1061 : m_PrimTable(177) = 1063 : m_PrimTable(178) = 1069 : m_PrimTable(179) = 1087
    m_PrimTable(180) = 1091 : m_PrimTable(181) = 1093 : m_PrimTable(182) = 1097 : m_PrimTable(183) = 1103 : m_PrimTable(184) = 1109
    m_PrimTable(185) = 1117 : m_PrimTable(186) = 1123 : m_PrimTable(187) = 1129 : m_PrimTable(188) = 1151 : m_PrimTable(189) = 1153
    m_PrimTable(190) = 1163 : m_PrimTable(191) = 1171 : m_PrimTable(192) = 1181 : m_PrimTable(193) = 1187 : m_PrimTable(194) = 1193
    m_PrimTable(195) = 1201 : m_PrimTable(196) = 1213 : m_PrimTable(197) = 1217 : m_PrimTable(198) = 1223 : m_PrimTable(199) = 1229
    m_PrimTable(200) = 1231 : m_PrimTable(201) = 1237 : m_PrimTable(202) = 1249 : m_PrimTable(203) = 1259 : m_PrimTable(204) = 1277
    m_PrimTable(205) = 1279 : m_PrimTable(206) = 1283 : m_PrimTable(207) = 1289 : m_PrimTable(208) = 1291 : m_PrimTable(209) = 1297
    m_PrimTable(210) = 1301 : m_PrimTable(211) = 1303 : m_PrimTable(212) = 1307 : m_PrimTable(213) = 1319 : m_PrimTable(214) = 1321
    m_PrimTable(215) = 1327 : m_PrimTable(216) = 1361 : m_PrimTable(217) = 1367 : m_PrimTable(218) = 1373 : m_PrimTable(219) = 1381
    m_PrimTable(220) = 1399 : m_PrimTable(221) = 1409 : m_PrimTable(222) = 1423 : m_PrimTable(223) = 1427 : m_PrimTable(224) = 1429
    m_PrimTable(225) = 1433 : m_PrimTable(226) = 1439 : m_PrimTable(227) = 1447 : m_PrimTable(228) = 1451 : m_PrimTable(229) = 1453
    m_PrimTable(230) = 1459 : m_PrimTable(231) = 1471 : m_PrimTable(232) = 1481 : m_PrimTable(233) = 1483 : m_PrimTable(234) = 1487
    m_PrimTable(235) = 1489 : m_PrimTable(236) = 1493 : m_PrimTable(237) = 1499 : m_PrimTable(238) = 1511 : m_PrimTable(239) = 1523
    m_PrimTable(240) = 1531 : m_PrimTable(241) = 1543 : m_PrimTable(242) = 1549 : m_PrimTable(243) = 1553 : m_PrimTable(244) = 1559
    m_PrimTable(245) = 1567 : m_PrimTable(246) = 1571 : m_PrimTable(247) = 1579 : m_PrimTable(248) = 1583 : m_PrimTable(249) = 1597
    m_PrimTable(250) = 1601 : m_PrimTable(251) = 1607 : m_PrimTable(252) = 1609 : m_PrimTable(253) = 1613 : m_PrimTable(254) = 1619
    m_PrimTable(255) = 1621

  End Sub

  ''' <summary>
  ''' Builds both tables, so callers need no further setup step.
  ''' </summary>
  Public Sub New()
    Class_Initialize_Renamed()
  End Sub

  ''' <summary>
  ''' Produces the key for the next character from one byte. The value passed in as CRC32 is
  ''' overwritten, not combined, so the result depends only on Data and equal bytes always give
  ''' equal keys.
  ''' </summary>
  Public Sub UpdateCRC32(ByRef CRC32 As Integer, ByRef Data As Byte)

    ' The / is floating-point division and CInt rounds to the nearest whole number: for Data = 1,
    ' -301047508 / 5 = -60209501.6 becomes -60209502. Callers pass the sum or difference through
    ' cByt, so only the key's low byte affects their output.
    CRC32 = CInt(m_CRC32(Data) / m_PrimTable(Data))

  End Sub

  ''' <summary>
  ''' The output is one character longer than Text: a random first character, then each original
  ''' character shifted by a key from the encoded character just before it, so the shifts chain
  ''' through the string. An empty Text yields only the random character, which DecodeString turns
  ''' back into an empty string.
  ''' </summary>
  Public Function EncodeString(ByVal Text As String) As String

    Dim i As Integer, CRC32 As Integer, RandomByte As Byte

    ' Seeds the generator from the time of day so the first character varies between calls.
    Randomize(DateAndTime.Timer)
    ' Rnd(1) lies in [0, 1), so the product stays below 254 and the conversion to Byte rounds it
    ' to a value from 0 to 254; the first character is never code 255.
    RandomByte = Rnd(1) * 254
    ' This character carries no data and only seeds the first key; it sits at position 1, which is
    ' why this loop and DecodeString both start at 2.
    Text = Chr(RandomByte) & Text
    For i = 2 To Len(Text)
      ' RandomByte still holds the previous encoded byte here, the random prefix on the first
      ' pass, so every key comes from characters that DecodeString also sees.
      UpdateCRC32(CRC32, RandomByte)
      ' A character code above 255 would overflow the Byte.
      RandomByte = Asc(Mid(Text, i, 1))
      ' Adds the key and keeps the low byte. With prefix byte 0 the key is 1996959894 / 3 =
      ' 665653298, whose low byte is 50, so 'A' (65) becomes 115, 's'. This result also feeds the
      ' next key.
      RandomByte = cByt(RandomByte + CRC32)
      ' Replaces the character in place, so the length of Text stays the same during the loop.
      Mid(Text, i, 1) = Chr(RandomByte)
    Next

    EncodeString = Text

  End Function

  ''' <summary>
  ''' The first character only seeds the first key; each later character is shifted back by the key
  ''' from the encoded character before it, and the seed is dropped from the result. Text must hold
  ''' at least one character, since Asc of an empty string throws. A round trip needs Chr and Asc to
  ''' map every code from 0 to 255 back to itself in the current ANSI code page.
  ''' </summary>
  Public Function DecodeString(ByVal Text As String) As String

    Dim i As Integer, CRC32 As Integer, RandomByte As Byte, CurByte As Byte

    RandomByte = Asc(Text)
    ' With a one-character Text the loop does not run and the result is empty.
    For i = 2 To Len(Text)
      ' RandomByte holds the previous encoded byte, never a decoded one, matching the key chain
      ' EncodeString built.
      UpdateCRC32(CRC32, RandomByte)
      RandomByte = Asc(Mid(Text, i, 1))
      ' Subtracting the key and keeping the low byte undoes the addition: 115 - 665653298 =
      ' -665653183, and -665653183 And 255 gives 65, the original 'A'. The decoded value goes to
      ' CurByte, so RandomByte keeps the encoded byte for the next key.
      CurByte = cByt(RandomByte - CRC32)
      Mid(Text, i, 1) = Chr(CurByte)
    Next

    ' Starting at position 2 removes the seed character.
    DecodeString = Mid(Text, 2)

  End Function

End Class
