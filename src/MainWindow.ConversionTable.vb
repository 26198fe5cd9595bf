Option Strict Off
Imports System
Imports System.IO.Ports
Imports System.Net.Mail
Imports System.Math
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Fills three parallel arrays, one row per index. For each row, m_lAnamnesisMatrixRalveVio
    ''' holds the RalveVio history code, m_iAnamnesisMatrix the MeldaVik value, and
    ''' m_lAnamnesisMatrixTextNumber a text group number for some rows. Every index from 0 to 239 is
    ''' written in the first two arrays, so both need an upper bound of at least 239; a smaller
    ''' array throws IndexOutOfRangeException and leaves the later rows unset. The text number array
    ''' is written only up to index 217. One entry is the same index in all three arrays, so
    ''' inserting a row means moving every later index in all three together.
    ''' </summary>
    Private Sub FillConversionTableRalveVio2MeldaVikMatrix()
        'RalveVio -> MeldaVik
        'Allergie -> Allergien 30100
        'AllergieNota -> Nota anamnesi intolleranze --> 30103
        m_lAnamnesisMatrixRalveVio(0) = 0
        ' A row with code 0 and value 0 carries no pairing. Such rows still take an index, so
        ' removing one would move every later row.
        m_iAnamnesisMatrix(0) = 0
        'OstruzioneNasale -> Allergien (nasale)
        'OstruzioneNasaleNota -> concatenare a 30103
        m_lAnamnesisMatrixRalveVio(1) = 0
        m_iAnamnesisMatrix(1) = 0
        'Farmaci -> anamnesi farmaci 10100
        'FarmaciNota -> Concatenare a 10100 --> 10101
        '20100 Farmaci assunti per via ev
        m_lAnamnesisMatrixRalveVio(2) = 0
        ' Row 2 pairs a non-zero value with code 0. Together with row 122, these are the only rows
        ' where the code is 0 but the value is neither 0 nor -2.
        m_iAnamnesisMatrix(2) = 2103856
        'Farmaci ha commenti
        m_lAnamnesisMatrixRalveVio(3) = 0
        m_iAnamnesisMatrix(3) = 0

        ' Non-zero RalveVio codes appear once each and rise with the row index. A group header
        ' ends in 00, and its sub-codes follow with the same stem and 01, 02 and so on; for
        ' example, 30100 is followed by 30101 to 30103. From 30100 the group stems go up by 100
        ' each, ending at 34400.
        m_lAnamnesisMatrixRalveVio(4) = 10100
        m_iAnamnesisMatrix(4) = 2103656
        m_lAnamnesisMatrixRalveVio(5) = 10101
        ' -2 is a separate marker from 0 in m_iAnamnesisMatrix. In the first block it goes on the
        ' sub-codes 10101, 20101, 20102, 20201 and 20202. After that it goes only on rows with
        ' code 0 that come under an AltroPara comment. Rows described as having no paragraph or no
        ' parameter get 0 instead. Keep the two values apart when editing.
        m_iAnamnesisMatrix(5) = -2

        'FarmaciSonnifero -> atropina 10200
        m_lAnamnesisMatrixRalveVio(6) = 10200
        m_iAnamnesisMatrix(6) = 2103456
        'Sonnifero esami -> prosecuzione vecchia anamnesi 10300
        m_lAnamnesisMatrixRalveVio(7) = 10300
        m_iAnamnesisMatrix(7) = 2103356

        'Patologie sistemiche
        m_lAnamnesisMatrixRalveVio(8) = 0
        m_iAnamnesisMatrix(8) = 0
        m_lAnamnesisMatrixRalveVio(9) = 20100
        m_iAnamnesisMatrix(9) = 2103156
        m_lAnamnesisMatrixRalveVio(10) = 20101
        ' 20101 and 20102 both take -2 and fall under the 20100 row above. The same layout is used
        ' for 20201 and 20202 under 20200.
        m_iAnamnesisMatrix(10) = -2
        m_lAnamnesisMatrixRalveVio(11) = 20102
        m_iAnamnesisMatrix(11) = -2
        'Nessun paragrafo
        m_lAnamnesisMatrixRalveVio(12) = 0
        m_iAnamnesisMatrix(12) = 0

        'Terapie
        m_lAnamnesisMatrixRalveVio(13) = 20200
        m_iAnamnesisMatrix(13) = 2102756
        m_lAnamnesisMatrixRalveVio(14) = 20201
        m_iAnamnesisMatrix(14) = -2
        m_lAnamnesisMatrixRalveVio(15) = 20202
        m_iAnamnesisMatrix(15) = -2
        'Nessun paragrafo
        m_lAnamnesisMatrixRalveVio(16) = 0
        m_iAnamnesisMatrix(16) = 0

        'Malattia d'esordio -> rimangono tali 30100
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(17) = 30100
        m_iAnamnesisMatrix(17) = 2122356
        ' Text group numbers are handed out from 1 to 44, rising with the row index, with no gap
        ' and no repeat. Only these 44 rows are written in m_lAnamnesisMatrixTextNumber. Every
        ' other row keeps whatever the array already held, so calling this again on an array in
        ' use does not clear them. For most groups the number follows from the code: 31000 gives
        ' (31000 - 30000) / 100 = 10. Numbers 9 and 16 are the exceptions.
        m_lAnamnesisMatrixTextNumber(17) = 1
        'AltroPara -> Testo 30101 --> concatenare 3 proprietà
        m_lAnamnesisMatrixRalveVio(18) = 0
        ' From here on, each AltroPara row has code 0 and value -2. It usually comes right after a
        ' group header and before that group's numbered sub-codes.
        m_iAnamnesisMatrix(18) = -2
        m_lAnamnesisMatrixRalveVio(19) = 30101
        m_iAnamnesisMatrix(19) = 2032156
        m_lAnamnesisMatrixRalveVio(20) = 30102
        m_iAnamnesisMatrix(20) = 2042056
        m_lAnamnesisMatrixRalveVio(21) = 30103
        m_iAnamnesisMatrix(21) = 2041956

        'Flogosi respiratorie, oftalmiche, duodeno... -> Traumi infezioni
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(22) = 30200
        m_iAnamnesisMatrix(22) = 2121856
        m_lAnamnesisMatrixTextNumber(22) = 2
        'AltroPara -> Testo 30201 --> concatenare 7 proprietà
        m_lAnamnesisMatrixRalveVio(23) = 0
        m_iAnamnesisMatrix(23) = -2
        m_lAnamnesisMatrixRalveVio(24) = 30201
        m_iAnamnesisMatrix(24) = 2031656
        m_lAnamnesisMatrixRalveVio(25) = 30202
        m_iAnamnesisMatrix(25) = 2031556
        m_lAnamnesisMatrixRalveVio(26) = 30203
        m_iAnamnesisMatrix(26) = 2041456

        'LesioniSospOrali -> Dermatosi e lesioni orali
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(27) = 30300
        m_iAnamnesisMatrix(27) = 2121356
        m_lAnamnesisMatrixTextNumber(27) = 3
        'Aggiunge ETILISMO ABITUALE TUMORI
        m_lAnamnesisMatrixRalveVio(28) = 0
        m_iAnamnesisMatrix(28) = 0
        'Selezione della lesione buccale un testo proprio
        'AltroPara -> Testo 30401 --> concatenare 8 proprietà
        'ANNOTAZIONI un paragrafo proprio
        m_lAnamnesisMatrixRalveVio(29) = 30400
        m_iAnamnesisMatrix(29) = 2121156
        m_lAnamnesisMatrixTextNumber(29) = 4
        m_lAnamnesisMatrixRalveVio(30) = 0
        m_iAnamnesisMatrix(30) = -2
        m_lAnamnesisMatrixRalveVio(31) = 30401
        m_iAnamnesisMatrix(31) = 2030956
        m_lAnamnesisMatrixRalveVio(32) = 30402
        m_iAnamnesisMatrix(32) = 2040856

        'Tumore
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(33) = 30500
        m_iAnamnesisMatrix(33) = 2120756
        m_lAnamnesisMatrixTextNumber(33) = 5
        'AltroPara -> Testo 30501 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(34) = 0
        m_iAnamnesisMatrix(34) = -2
        m_lAnamnesisMatrixRalveVio(35) = 30501
        m_iAnamnesisMatrix(35) = 2030556

        'Anomalie congenite
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(36) = 30600
        m_iAnamnesisMatrix(36) = 2130456
        m_lAnamnesisMatrixTextNumber(36) = 6
        'AltroPara -> Testo 30601 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(37) = 0
        m_iAnamnesisMatrix(37) = -2
        m_lAnamnesisMatrixRalveVio(38) = 30601
        m_iAnamnesisMatrix(38) = 2030256
        m_lAnamnesisMatrixRalveVio(39) = 30602
        m_iAnamnesisMatrix(39) = 2030156
        'Allergie
        m_lAnamnesisMatrixRalveVio(40) = 0
        m_iAnamnesisMatrix(40) = 0
        m_lAnamnesisMatrixRalveVio(41) = 30603
        m_iAnamnesisMatrix(41) = 2043930
        m_lAnamnesisMatrixRalveVio(42) = 30604
        m_iAnamnesisMatrix(42) = 2033830
        m_lAnamnesisMatrixRalveVio(43) = 30605
        m_iAnamnesisMatrix(43) = 2033730
        m_lAnamnesisMatrixRalveVio(44) = 30606
        m_iAnamnesisMatrix(44) = 2043630

        'MalattieGastrointestinali -> Sist. gastr - urin - geniale
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(45) = 30700
        m_iAnamnesisMatrix(45) = 2123530
        m_lAnamnesisMatrixTextNumber(45) = 7
        'AltroPara -> Testo 30701 --> concatenare 4 proprietà
        m_lAnamnesisMatrixRalveVio(46) = 0
        m_iAnamnesisMatrix(46) = -2
        m_lAnamnesisMatrixRalveVio(47) = 30701
        m_iAnamnesisMatrix(47) = 2023330
        m_lAnamnesisMatrixRalveVio(48) = 30702
        m_iAnamnesisMatrix(48) = 2033230
        m_lAnamnesisMatrixRalveVio(49) = 30703
        m_iAnamnesisMatrix(49) = 2033130
        m_lAnamnesisMatrixRalveVio(50) = 30704
        m_iAnamnesisMatrix(50) = 2043030

        'Altre
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(51) = 30800
        m_iAnamnesisMatrix(51) = 2122930
        m_lAnamnesisMatrixTextNumber(51) = 8
        'Nessun parametro
        m_lAnamnesisMatrixRalveVio(52) = 0
        m_iAnamnesisMatrix(52) = 0
        ' Text number 9 sits on a row whose code and value are both 0. The 30900 group header two
        ' rows below gets no text number of its own, so the number and that group's code are on
        ' different rows.
        m_lAnamnesisMatrixTextNumber(52) = 9

        'AltroPara -> Testo 30901 --> concatenare 2 proprietà
        'Si -> Scelta medico ma propetà trimestre 2033904
        'No -> Paragrafo senza parametri ETILISMO ABITUALE VICIO DEL FUMO
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(53) = 30900
        ' Of the headers ending in 00 from 30100 onward, 30900 and 31600 are the only ones written
        ' without a text number on the same row.
        m_iAnamnesisMatrix(53) = 2122730
        m_lAnamnesisMatrixRalveVio(54) = 0
        m_iAnamnesisMatrix(54) = -2
        m_lAnamnesisMatrixRalveVio(55) = 30901
        m_iAnamnesisMatrix(55) = 2022530
        m_lAnamnesisMatrixRalveVio(56) = 0
        ' A 0/0 row between 30901 and 30902. The sub-codes keep rising across it, so a gap in the
        ' rows does not break the order of the codes.
        m_iAnamnesisMatrix(56) = 0
        m_lAnamnesisMatrixRalveVio(57) = 30902
        m_iAnamnesisMatrix(57) = 2032330
        m_lAnamnesisMatrixRalveVio(58) = 30903
        m_iAnamnesisMatrix(58) = 2042230

        'OSTEOPOROSI -> Patologie endocrine e metaboliche
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(59) = 31000
        m_iAnamnesisMatrix(59) = 2122130
        m_lAnamnesisMatrixTextNumber(59) = 10
        'AltroPara -> Testo 31001 --> concatenare 5 proprietà
        m_lAnamnesisMatrixRalveVio(60) = 0
        m_iAnamnesisMatrix(60) = -2
        m_lAnamnesisMatrixRalveVio(61) = 31001
        m_iAnamnesisMatrix(61) = 2031930
        m_lAnamnesisMatrixRalveVio(62) = 31002
        m_iAnamnesisMatrix(62) = 2031830

        'TirodeFormic -> Sindromi scheletriche: Displasie
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(63) = 0
        m_iAnamnesisMatrix(63) = 0
        m_lAnamnesisMatrixRalveVio(64) = 31003
        m_iAnamnesisMatrix(64) = 2031630
        m_lAnamnesisMatrixRalveVio(65) = 31004
        m_iAnamnesisMatrix(65) = 2031530
        m_lAnamnesisMatrixRalveVio(66) = 31005
        m_iAnamnesisMatrix(66) = 2041430

        'MalattieSangueHC -> Anamnesi ematologica
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(67) = 31100
        m_iAnamnesisMatrix(67) = 2121330
        m_lAnamnesisMatrixTextNumber(67) = 11
        'AltroPara -> Testo 31101 --> concatenare 4 proprietà
        m_lAnamnesisMatrixRalveVio(68) = 0
        m_iAnamnesisMatrix(68) = -2
        m_lAnamnesisMatrixRalveVio(69) = 31101
        m_iAnamnesisMatrix(69) = 2031130
        m_lAnamnesisMatrixRalveVio(70) = 31102
        m_iAnamnesisMatrix(70) = 2031030
        m_lAnamnesisMatrixRalveVio(71) = 31103
        m_iAnamnesisMatrix(71) = 2030930
        m_lAnamnesisMatrixRalveVio(72) = 31104
        m_iAnamnesisMatrix(72) = 2040830

        'Neopatie HC -> Neoplasie benigne e maligne
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(73) = 31200
        m_iAnamnesisMatrix(73) = 2120730
        m_lAnamnesisMatrixTextNumber(73) = 12
        'AltroPara -> Testo 31201 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(74) = 0
        m_iAnamnesisMatrix(74) = -2
        m_lAnamnesisMatrixRalveVio(75) = 31201
        m_iAnamnesisMatrix(75) = 2030530
        m_lAnamnesisMatrixRalveVio(76) = 31202
        m_iAnamnesisMatrix(76) = 2040430
        'Anamnesi etilica
        m_lAnamnesisMatrixRalveVio(77) = 0
        m_iAnamnesisMatrix(77) = 0

        'NeurologiacaHC -> Patologie neurologiche
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(78) = 31300
        m_iAnamnesisMatrix(78) = 2120230
        m_lAnamnesisMatrixTextNumber(78) = 13
        'Aggiunge tempo e terapie
        'AltroPara -> Testo 31301 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(79) = 0
        ' The AltroPara row for 31300. The next row, marked as having no parameter, gets 0, not
        ' -2.
        m_iAnamnesisMatrix(79) = -2
        'Nessun parametro
        'Indicazioni MIGRAINA
        m_lAnamnesisMatrixRalveVio(80) = 0
        m_iAnamnesisMatrix(80) = 0
        m_lAnamnesisMatrixRalveVio(81) = 31301
        ' 31301 comes after two rows with code 0, one with -2 and one with 0, rather than right
        ' after the AltroPara row as in most groups.
        m_iAnamnesisMatrix(81) = 2033904
        m_lAnamnesisMatrixRalveVio(82) = 31302
        m_iAnamnesisMatrix(82) = 2033804
        m_lAnamnesisMatrixRalveVio(83) = 31303
        m_iAnamnesisMatrix(83) = 2043704

        'EpilessiaHC -> lo lascio distinto per la gestione epilettica
        'Riconoscimento del testo Epilessia
        m_lAnamnesisMatrixRalveVio(84) = 31400
        m_iAnamnesisMatrix(84) = 2123604
        m_lAnamnesisMatrixTextNumber(84) = 14
        'AltroPara -> Testo 31401 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(85) = 0
        m_iAnamnesisMatrix(85) = -2
        m_lAnamnesisMatrixRalveVio(86) = 31401
        m_iAnamnesisMatrix(86) = 2033404
        m_lAnamnesisMatrixRalveVio(87) = 31402
        m_iAnamnesisMatrix(87) = 2033304

        'AutoimmuniHC -> Autismo e autoimmuni
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(88) = 31500
        m_iAnamnesisMatrix(88) = 2123204
        m_lAnamnesisMatrixTextNumber(88) = 15

        'VascularitaHC -> Transitoria ischemica e cerebrovascolare
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(89) = 0
        m_iAnamnesisMatrix(89) = 0
        ' Like number 9, text number 16 is placed on a row with code 0 and value 0. The 31600
        ' header below it gets no text number.
        m_lAnamnesisMatrixTextNumber(89) = 16

        'InfezioniHC -> Infezioni al SNC
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(90) = 0
        m_iAnamnesisMatrix(90) = 0
        m_lAnamnesisMatrixRalveVio(91) = 31600
        ' 31600 follows two rows whose code is 0, one with value 0 and one with -2. There is no
        ' text number on this row.
        m_iAnamnesisMatrix(91) = 2132904
        m_lAnamnesisMatrixRalveVio(92) = 0
        m_iAnamnesisMatrix(92) = -2
        m_lAnamnesisMatrixRalveVio(93) = 31601
        m_iAnamnesisMatrix(93) = 2032704
        m_lAnamnesisMatrixRalveVio(94) = 31602
        m_iAnamnesisMatrix(94) = 2032604
        m_lAnamnesisMatrixRalveVio(95) = 31603
        m_iAnamnesisMatrix(95) = 2032504
        m_lAnamnesisMatrixRalveVio(96) = 31604
        m_iAnamnesisMatrix(96) = 2032404

        'SNCHC -> Patologie del sistema nervoso
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(97) = 31700
        m_iAnamnesisMatrix(97) = 2122304
        m_lAnamnesisMatrixTextNumber(97) = 17
        'AltroPara -> Testo 31701 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(98) = 0
        m_iAnamnesisMatrix(98) = -2
        m_lAnamnesisMatrixRalveVio(99) = 31701
        m_iAnamnesisMatrix(99) = 2032104

        'ASDHC -> Autismo e autoimmuni
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(100) = 31800
        m_iAnamnesisMatrix(100) = 2122004
        m_lAnamnesisMatrixTextNumber(100) = 18
        'AltroPara -> Testo 31801 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(101) = 0
        m_iAnamnesisMatrix(101) = -2
        m_lAnamnesisMatrixRalveVio(102) = 31801
        m_iAnamnesisMatrix(102) = 2031804
        m_lAnamnesisMatrixRalveVio(103) = 31802
        m_iAnamnesisMatrix(103) = 2031704
        'NessunParagrafo
        m_lAnamnesisMatrixRalveVio(104) = 0
        m_iAnamnesisMatrix(104) = 0

        'TraumiMRHC -> midollo
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(105) = 31900
        m_iAnamnesisMatrix(105) = 2131504
        m_lAnamnesisMatrixTextNumber(105) = 19
        'AltroPara -> Testo 31901 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(106) = 0
        m_iAnamnesisMatrix(106) = -2
        m_lAnamnesisMatrixRalveVio(107) = 31901
        m_iAnamnesisMatrix(107) = 2041304
        m_lAnamnesisMatrixRalveVio(108) = 31902
        m_iAnamnesisMatrix(108) = 2041204
        'NessunParagrafo
        m_lAnamnesisMatrixRalveVio(109) = 0
        m_iAnamnesisMatrix(109) = 0

        'Sclerosi multipla HC -> resta come patologia autonoma
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(110) = 32000
        m_iAnamnesisMatrix(110) = 2121004
        m_lAnamnesisMatrixTextNumber(110) = 20
        'AltroPara -> Testo 32001 --> concatenare 3 proprietà
        m_lAnamnesisMatrixRalveVio(111) = 0
        m_iAnamnesisMatrix(111) = -2
        m_lAnamnesisMatrixRalveVio(112) = 32001
        m_iAnamnesisMatrix(112) = 2020804
        m_lAnamnesisMatrixRalveVio(113) = 32002
        m_iAnamnesisMatrix(113) = 2030704
        m_lAnamnesisMatrixRalveVio(114) = 32003
        m_iAnamnesisMatrix(114) = 2040604

        'Encefalopatie HC -> distinta
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(115) = 32100
        m_iAnamnesisMatrix(115) = 2120504
        m_lAnamnesisMatrixTextNumber(115) = 21
        'AltroPara -> Testo 32101 --> concatenare 3 proprietà
        m_lAnamnesisMatrixRalveVio(116) = 0
        m_iAnamnesisMatrix(116) = -2
        m_lAnamnesisMatrixRalveVio(117) = 32101
        m_iAnamnesisMatrix(117) = 2030304
        m_lAnamnesisMatrixRalveVio(118) = 32102
        m_iAnamnesisMatrix(118) = 2040204
        m_lAnamnesisMatrixRalveVio(119) = 32103
        m_iAnamnesisMatrix(119) = 2040104
        'Nessun paragrafo
        m_lAnamnesisMatrixRalveVio(120) = 0
        m_iAnamnesisMatrix(120) = 0

        'Patologie Oftalmiche -> Sindromi oculari
        m_lAnamnesisMatrixRalveVio(121) = 0
        m_iAnamnesisMatrix(121) = 0
        m_lAnamnesisMatrixRalveVio(122) = 0
        ' Code 0 with a non-zero value, as in row 2. The rows on either side are 0 in both arrays.
        m_iAnamnesisMatrix(122) = 1103856
        m_lAnamnesisMatrixRalveVio(123) = 0
        m_iAnamnesisMatrix(123) = 0
        'Patologie congenite
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(124) = 32200
        m_iAnamnesisMatrix(124) = 1123656
        m_lAnamnesisMatrixTextNumber(124) = 22
        'AltroPara -> Testo 32201 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(125) = 0
        m_iAnamnesisMatrix(125) = -2
        m_lAnamnesisMatrixRalveVio(126) = 32201
        m_iAnamnesisMatrix(126) = 1033456
        m_lAnamnesisMatrixRalveVio(127) = 32202
        m_iAnamnesisMatrix(127) = 1043356

        'Infezioni Oculari
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(128) = 32300
        m_iAnamnesisMatrix(128) = 1123256
        m_lAnamnesisMatrixTextNumber(128) = 23
        'AltroPara -> Testo 32301 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(129) = 0
        m_iAnamnesisMatrix(129) = -2
        m_lAnamnesisMatrixRalveVio(130) = 32301
        m_iAnamnesisMatrix(130) = 1023056
        m_lAnamnesisMatrixRalveVio(131) = 32302
        m_iAnamnesisMatrix(131) = 1032956
        'Patologie retina
        m_lAnamnesisMatrixRalveVio(132) = 0
        m_iAnamnesisMatrix(132) = 0
        m_lAnamnesisMatrixRalveVio(133) = 32303
        m_iAnamnesisMatrix(133) = 1042756

        'Spondilosi
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(134) = 32400
        m_iAnamnesisMatrix(134) = 1122656
        m_lAnamnesisMatrixTextNumber(134) = 24
        'AltroPara -> Testo 32401 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(135) = 0
        m_iAnamnesisMatrix(135) = -2
        m_lAnamnesisMatrixRalveVio(136) = 32401
        m_iAnamnesisMatrix(136) = 1022456
        m_lAnamnesisMatrixRalveVio(137) = 32402
        m_iAnamnesisMatrix(137) = 1032356

        'Tumori
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(138) = 0
        m_iAnamnesisMatrix(138) = 0
        m_lAnamnesisMatrixRalveVio(139) = 32500
        m_iAnamnesisMatrix(139) = 1132156
        m_lAnamnesisMatrixTextNumber(139) = 25
        'AltroPara -> Testo 32501 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(140) = 0
        m_iAnamnesisMatrix(140) = -2
        m_lAnamnesisMatrixRalveVio(141) = 32501
        m_iAnamnesisMatrix(141) = 1041956
        m_lAnamnesisMatrixRalveVio(142) = 32502
        m_iAnamnesisMatrix(142) = 1041856

        'Glaucoma
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(143) = 32600
        m_iAnamnesisMatrix(143) = 1121756
        m_lAnamnesisMatrixTextNumber(143) = 26
        'AltroPara -> Testo 32601 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(144) = 0
        m_iAnamnesisMatrix(144) = -2
        m_lAnamnesisMatrixRalveVio(145) = 32601
        m_iAnamnesisMatrix(145) = 1021556
        m_lAnamnesisMatrixRalveVio(146) = 32602
        m_iAnamnesisMatrix(146) = 1031456

        'Vascolari
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(147) = 0
        m_iAnamnesisMatrix(147) = 0
        m_lAnamnesisMatrixRalveVio(148) = 32700
        m_iAnamnesisMatrix(148) = 1131256
        m_lAnamnesisMatrixTextNumber(148) = 27
        'AltroPara -> Testo 32701 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(149) = 0
        m_iAnamnesisMatrix(149) = -2
        m_lAnamnesisMatrixRalveVio(150) = 32701
        m_iAnamnesisMatrix(150) = 1031056
        m_lAnamnesisMatrixRalveVio(151) = 32702
        m_iAnamnesisMatrix(151) = 1030956

        'Ipertensione
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(152) = 32800
        m_iAnamnesisMatrix(152) = 1120856
        m_lAnamnesisMatrixTextNumber(152) = 28
        'AltroPara -> Testo 32801 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(153) = 0
        m_iAnamnesisMatrix(153) = -2
        'Cataratta congenite
        m_lAnamnesisMatrixRalveVio(154) = 0
        m_iAnamnesisMatrix(154) = 0
        m_lAnamnesisMatrixRalveVio(155) = 32801
        m_iAnamnesisMatrix(155) = 1020556
        m_lAnamnesisMatrixRalveVio(156) = 32802
        m_iAnamnesisMatrix(156) = 1020456

        'Cataratta Traumatica
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(157) = 0
        m_iAnamnesisMatrix(157) = 0
        m_lAnamnesisMatrixRalveVio(158) = 32900
        m_iAnamnesisMatrix(158) = 1120256
        m_lAnamnesisMatrixTextNumber(158) = 29
        'AltroPara -> Testo 32901 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(159) = 0
        m_iAnamnesisMatrix(159) = -2
        'Interventi pregressi strabismo
        m_lAnamnesisMatrixRalveVio(160) = 0
        m_iAnamnesisMatrix(160) = 0
        m_lAnamnesisMatrixRalveVio(161) = 0
        m_iAnamnesisMatrix(161) = 0
        m_lAnamnesisMatrixRalveVio(162) = 32901
        m_iAnamnesisMatrix(162) = 1033830
        m_lAnamnesisMatrixRalveVio(163) = 32902
        m_iAnamnesisMatrix(163) = 1033730
        m_lAnamnesisMatrixRalveVio(164) = 32903
        m_iAnamnesisMatrix(164) = 1043630
        m_lAnamnesisMatrixRalveVio(165) = 32904
        m_iAnamnesisMatrix(165) = 1043530

        'Cataratta Traumatica
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(166) = 0
        m_iAnamnesisMatrix(166) = 0
        m_lAnamnesisMatrixRalveVio(167) = 33000
        m_iAnamnesisMatrix(167) = 1133330
        m_lAnamnesisMatrixTextNumber(167) = 30
        'AltroPara -> Testo 33001 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(168) = 0
        m_iAnamnesisMatrix(168) = -2
        m_lAnamnesisMatrixRalveVio(169) = 33001
        m_iAnamnesisMatrix(169) = 1043130
        m_lAnamnesisMatrixRalveVio(170) = 33002
        m_iAnamnesisMatrix(170) = 1033030

        'Varia e Altro
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(171) = 33100
        m_iAnamnesisMatrix(171) = 1122930
        m_lAnamnesisMatrixTextNumber(171) = 31
        'AltroPara -> Testo 33101 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(172) = 0
        m_iAnamnesisMatrix(172) = -2
        m_lAnamnesisMatrixRalveVio(173) = 33101
        m_iAnamnesisMatrix(173) = 1032730
        'Nessun parametro
        m_lAnamnesisMatrixRalveVio(174) = 0
        m_iAnamnesisMatrix(174) = 0
        m_lAnamnesisMatrixRalveVio(175) = 33102
        m_iAnamnesisMatrix(175) = 1032530
        m_lAnamnesisMatrixRalveVio(176) = 33103
        m_iAnamnesisMatrix(176) = 1032430
        m_lAnamnesisMatrixRalveVio(177) = 33104
        m_iAnamnesisMatrix(177) = 1042330
        m_lAnamnesisMatrixRalveVio(178) = 33105
        m_iAnamnesisMatrix(178) = 1042230

        'Disturbi del comportamento
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(179) = 33200
        m_iAnamnesisMatrix(179) = 1122130
        m_lAnamnesisMatrixTextNumber(179) = 32
        'AltroPara -> Testo 33201 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(180) = 0
        m_iAnamnesisMatrix(180) = -2
        m_lAnamnesisMatrixRalveVio(181) = 33201
        m_iAnamnesisMatrix(181) = 1021930
        m_lAnamnesisMatrixRalveVio(182) = 33202
        m_iAnamnesisMatrix(182) = 1021830
        m_lAnamnesisMatrixRalveVio(183) = 33203
        m_iAnamnesisMatrix(183) = 1021730

        'Allergie
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(184) = 33300
        m_iAnamnesisMatrix(184) = 1121630
        m_lAnamnesisMatrixTextNumber(184) = 33
        'AltroPara -> Testo 33301 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(185) = 0
        m_iAnamnesisMatrix(185) = -2
        m_lAnamnesisMatrixRalveVio(186) = 33301
        m_iAnamnesisMatrix(186) = 1021430
        m_lAnamnesisMatrixRalveVio(187) = 33302
        m_iAnamnesisMatrix(187) = 1021330
        m_lAnamnesisMatrixRalveVio(188) = 33303
        m_iAnamnesisMatrix(188) = 1021230
        m_lAnamnesisMatrixRalveVio(189) = 33304
        m_iAnamnesisMatrix(189) = 1021130
        m_lAnamnesisMatrixRalveVio(190) = 33305
        m_iAnamnesisMatrix(190) = 1021030
        m_lAnamnesisMatrixRalveVio(191) = 33306
        m_iAnamnesisMatrix(191) = 1020930
        m_lAnamnesisMatrixRalveVio(192) = 33307
        m_iAnamnesisMatrix(192) = 1020830
        m_lAnamnesisMatrixRalveVio(193) = 33308
        m_iAnamnesisMatrix(193) = 1020730
        m_lAnamnesisMatrixRalveVio(194) = 33309
        m_iAnamnesisMatrix(194) = 1020630
        m_lAnamnesisMatrixRalveVio(195) = 33310
        m_iAnamnesisMatrix(195) = 1020530
        m_lAnamnesisMatrixRalveVio(196) = 33311
        m_iAnamnesisMatrix(196) = 1020430
        m_lAnamnesisMatrixRalveVio(197) = 33312
        m_iAnamnesisMatrix(197) = 1020330

        'G. Cutanee
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(198) = 33400
        m_iAnamnesisMatrix(198) = 1110230
        m_lAnamnesisMatrixTextNumber(198) = 34
        'AltroPara -> Testo 33401 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(199) = 0
        m_iAnamnesisMatrix(199) = -2
        m_lAnamnesisMatrixRalveVio(200) = 0
        ' Another 0/0 row, between the AltroPara row and 33401, so the group takes four rows
        ' instead of three.
        m_iAnamnesisMatrix(200) = 0
        m_lAnamnesisMatrixRalveVio(201) = 33401
        ' Rows 198 to 207 each hold a header, an AltroPara row with -2, and one sub-code. Row 200
        ' is the only extra row in between.
        m_iAnamnesisMatrix(201) = 1013904

        'Tumore cute
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(202) = 33500
        m_iAnamnesisMatrix(202) = 1113804
        m_lAnamnesisMatrixTextNumber(202) = 35
        'AltroPara -> Testo 33501 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(203) = 0
        m_iAnamnesisMatrix(203) = -2
        m_lAnamnesisMatrixRalveVio(204) = 33501
        m_iAnamnesisMatrix(204) = 1013604

        'Ulcera
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(205) = 33600
        m_iAnamnesisMatrix(205) = 1113504
        m_lAnamnesisMatrixTextNumber(205) = 36
        'AltroPara -> Testo 33601 --> concatenare 2 proprietà
        m_lAnamnesisMatrixRalveVio(206) = 0
        m_iAnamnesisMatrix(206) = -2
        m_lAnamnesisMatrixRalveVio(207) = 33601
        m_iAnamnesisMatrix(207) = 1013304

        'Ambliopia
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(208) = 33700
        m_iAnamnesisMatrix(208) = 1113204
        ' From 33700 to 34400, headers come with no AltroPara row and no sub-codes, except 34401
        ' at the end. Each row still takes the next text number.
        m_lAnamnesisMatrixTextNumber(208) = 37

        'Anomalie oculari congenite
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(209) = 33800
        m_iAnamnesisMatrix(209) = 1123104
        m_lAnamnesisMatrixTextNumber(209) = 38

        'Corpi estranei
        'Riconoscimento del testo
        m_lAnamnesisMatrixRalveVio(210) = 33900
        m_iAnamnesisMatrix(210) = 1113004
        m_lAnamnesisMatrixTextNumber(210) = 39
        'Nessun parametro
        m_lAnamnesisMatrixRalveVio(211) = 0
        m_iAnamnesisMatrix(211) = 0

        '   ORECCHI
        'Gozzo
        m_lAnamnesisMatrixRalveVio(212) = 34000
        m_iAnamnesisMatrix(212) = 1112804
        m_lAnamnesisMatrixTextNumber(212) = 40

        'Ipoacusia
        m_lAnamnesisMatrixRalveVio(213) = 34100
        m_iAnamnesisMatrix(213) = 1112704
        m_lAnamnesisMatrixTextNumber(213) = 41
        'Nessun parametro
        m_lAnamnesisMatrixRalveVio(214) = 0
        m_iAnamnesisMatrix(214) = 0
        'Patologie congenite
        m_lAnamnesisMatrixRalveVio(215) = 34200
        m_iAnamnesisMatrix(215) = 1112504
        m_lAnamnesisMatrixTextNumber(215) = 42
        'Traumi delle strutture otogene e retrotimpaniche
        m_lAnamnesisMatrixRalveVio(216) = 34300
        m_iAnamnesisMatrix(216) = 1112404
        m_lAnamnesisMatrixTextNumber(216) = 43

        'Vertigini
        m_lAnamnesisMatrixRalveVio(217) = 34400
        m_iAnamnesisMatrix(217) = 1112304
        m_lAnamnesisMatrixTextNumber(217) = 44

        'Altre Orecchi
        m_lAnamnesisMatrixRalveVio(218) = 34401
        ' 34401 is the only non-zero code paired with value 0. The other sub-codes all get a value
        ' that is not zero.
        m_iAnamnesisMatrix(218) = 0

        'Cavo orale e alito cattivo
        m_lAnamnesisMatrixRalveVio(219) = 0      'NESSUN PARAGRAFO
        ' Rows 219 to 239 are set to 0 in both arrays, one statement each. This means they read 0
        ' after the call even if the arrays held other values before. The text number array is not
        ' touched for these rows.
        m_iAnamnesisMatrix(219) = 0
        m_lAnamnesisMatrixRalveVio(220) = 0
        m_iAnamnesisMatrix(220) = 0
        m_lAnamnesisMatrixRalveVio(221) = 0
        m_iAnamnesisMatrix(221) = 0
        m_lAnamnesisMatrixRalveVio(222) = 0
        m_iAnamnesisMatrix(222) = 0
        m_lAnamnesisMatrixRalveVio(223) = 0
        m_iAnamnesisMatrix(223) = 0
        m_lAnamnesisMatrixRalveVio(224) = 0
        m_iAnamnesisMatrix(224) = 0
        m_lAnamnesisMatrixRalveVio(225) = 0
        m_iAnamnesisMatrix(225) = 0
        m_lAnamnesisMatrixRalveVio(226) = 0
        m_iAnamnesisMatrix(226) = 0
        m_lAnamnesisMatrixRalveVio(227) = 0
        m_iAnamnesisMatrix(227) = 0
        m_lAnamnesisMatrixRalveVio(228) = 0
        m_iAnamnesisMatrix(228) = 0
        m_lAnamnesisMatrixRalveVio(229) = 0
        m_iAnamnesisMatrix(229) = 0
        m_lAnamnesisMatrixRalveVio(230) = 0
        m_iAnamnesisMatrix(230) = 0
        m_lAnamnesisMatrixRalveVio(231) = 0
        m_iAnamnesisMatrix(231) = 0
        m_lAnamnesisMatrixRalveVio(232) = 0
        m_iAnamnesisMatrix(232) = 0
        m_lAnamnesisMatrixRalveVio(233) = 0
        m_iAnamnesisMatrix(233) = 0
        m_lAnamnesisMatrixRalveVio(234) = 0
        m_iAnamnesisMatrix(234) = 0
        m_lAnamnesisMatrixRalveVio(235) = 0
        m_iAnamnesisMatrix(235) = 0
        m_lAnamnesisMatrixRalveVio(236) = 0
        m_iAnamnesisMatrix(236) = 0
        m_lAnamnesisMatrixRalveVio(237) = 0
        m_iAnamnesisMatrix(237) = 0
        m_lAnamnesisMatrixRalveVio(238) = 0
        m_iAnamnesisMatrix(238) = 0
        m_lAnamnesisMatrixRalveVio(239) = 0
        m_iAnamnesisMatrix(239) = 0
    End Sub

End Class
