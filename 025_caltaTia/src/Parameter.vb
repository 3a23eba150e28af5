''' <summary>
''' Class Parameter: Control Chart's ParameterTable
''' </summary>
Public Class Parameter
    ''' <summary>
    ''' Range factor table indexed directly by subgroup size, so sngd2(5) holds the value for n = 5.
    ''' With upper bound 100 it has 101 slots, 0 to 100. Slots 0 and 1 are never filled and stay 0,
    ''' which is why every lookup property clamps sizes below 2.
    ''' </summary>
    Private sngd2(100) As Single
    ''' <summary>
    ''' Factor table for the spread of the subgroup range, indexed the same way as sngd2. Together
    ''' with sngd2 it gives range-chart limit factors: for n = 5, 1 + 3 × 0.8641 / 2.326 ≈ 2.114 is
    ''' the upper range limit factor.
    ''' </summary>
    Private sngd3(100) As Single
    ''' <summary>
    ''' Bias factor table for the sample standard deviation. Dividing an average subgroup standard
    ''' deviation by it estimates sigma: n = 5 with an average of 2 gives 2 / 0.94 ≈ 2.128.
    ''' </summary>
    Private sngC4(100) As Single
    ''' <summary>
    ''' Lower-limit factor table for a standard deviation chart built on the average subgroup
    ''' standard deviation. It is 0 for sizes 2 to 5, so the lower limit is 0 for those sizes.
    ''' </summary>
    Private sngB3(100) As Single
    ''' <summary>
    ''' Upper-limit factor table paired with sngB3. With n = 4 and an average standard deviation of
    ''' 1.5, the upper limit is 2.27 × 1.5 = 3.405.
    ''' </summary>
    Private sngB4(100) As Single
    ''' <summary>
    ''' Lower-limit factor table for a standard deviation chart built on a known sigma rather than
    ''' an average. Like sngB3, it is 0 for sizes 2 to 5.
    ''' </summary>
    Private sngB5(100) As Single
    ''' <summary>
    ''' Upper-limit factor table paired with sngB5. It also backs the class's default property, so
    ''' indexing a Parameter object reads from here.
    ''' </summary>
    Private sngB6(100) As Single

    ''' <summary>
    ''' build the Parameter table
    ''' </summary>
    Private Sub ParameterTable()
        ' Fills the tables only for sizes 2 to 100, one assignment per slot. Each Double literal
        ' is stored rounded to single precision. The first entry gives n = 2 the factor 1.128, so
        ' an average range of 2.256 estimates sigma as 2.256 / 1.128 = 2.0.
        sngd2(2) = 1.128
        sngd2(3) = 1.693
        sngd2(4) = 2.059
        sngd2(5) = 2.326
        sngd2(6) = 2.534
        sngd2(7) = 2.704
        sngd2(8) = 2.847
        sngd2(9) = 2.97
        sngd2(10) = 3.078
        sngd2(11) = 3.173
        sngd2(12) = 3.258
        sngd2(13) = 3.336
        sngd2(14) = 3.407
        sngd2(15) = 3.472
        sngd2(16) = 3.532
        sngd2(17) = 3.588
        sngd2(18) = 3.64
        sngd2(19) = 3.689
        sngd2(20) = 3.735
        sngd2(21) = 3.778
        sngd2(22) = 3.819
        sngd2(23) = 3.858
        sngd2(24) = 3.895
        sngd2(25) = 3.931
        ' From size 26 upward the table is stepwise. Sizes 26 to 29 repeat the value for 25, so
        ' d2(27) returns 3.931, the same as d2(25).
        sngd2(26) = 3.931
        sngd2(27) = 3.931
        sngd2(28) = 3.931
        sngd2(29) = 3.931
        ' From 30 on, each block covers five sizes (30 to 34, 35 to 39 and so on). A lookup for 33
        ' returns the value stored for 30.
        sngd2(30) = 4.086
        sngd2(31) = 4.086
        sngd2(32) = 4.086
        sngd2(33) = 4.086
        sngd2(34) = 4.086
        sngd2(35) = 4.213
        sngd2(36) = 4.213
        sngd2(37) = 4.213
        sngd2(38) = 4.213
        sngd2(39) = 4.213
        sngd2(40) = 4.322
        sngd2(41) = 4.322
        sngd2(42) = 4.322
        sngd2(43) = 4.322
        sngd2(44) = 4.322
        sngd2(45) = 4.415
        sngd2(46) = 4.415
        sngd2(47) = 4.415
        sngd2(48) = 4.415
        sngd2(49) = 4.415
        sngd2(50) = 4.498
        sngd2(51) = 4.498
        sngd2(52) = 4.498
        sngd2(53) = 4.498
        sngd2(54) = 4.498
        sngd2(55) = 4.572
        sngd2(56) = 4.572
        sngd2(57) = 4.572
        sngd2(58) = 4.572
        sngd2(59) = 4.572
        sngd2(60) = 4.639
        sngd2(61) = 4.639
        sngd2(62) = 4.639
        sngd2(63) = 4.639
        sngd2(64) = 4.639
        sngd2(65) = 4.699
        sngd2(66) = 4.699
        sngd2(67) = 4.699
        sngd2(68) = 4.699
        sngd2(69) = 4.699
        sngd2(70) = 4.755
        sngd2(71) = 4.755
        sngd2(72) = 4.755
        sngd2(73) = 4.755
        sngd2(74) = 4.755
        sngd2(75) = 4.806
        sngd2(76) = 4.806
        sngd2(77) = 4.806
        sngd2(78) = 4.806
        sngd2(79) = 4.806
        sngd2(80) = 4.854
        sngd2(81) = 4.854
        sngd2(82) = 4.854
        sngd2(83) = 4.854
        sngd2(84) = 4.854
        sngd2(85) = 4.898
        sngd2(86) = 4.898
        sngd2(87) = 4.898
        sngd2(88) = 4.898
        sngd2(89) = 4.898
        sngd2(90) = 4.939
        sngd2(91) = 4.939
        sngd2(92) = 4.939
        sngd2(93) = 4.939
        sngd2(94) = 4.939
        sngd2(95) = 4.978
        sngd2(96) = 4.978
        sngd2(97) = 4.978
        sngd2(98) = 4.978
        sngd2(99) = 4.978
        ' Size 100 is the last slot. Because the properties clamp to 100, it is also the value
        ' returned for any larger size.
        sngd2(100) = 5.015
        ' Range-spread factors for sizes 2 to 100, with the same stepwise layout as sngd2 above
        ' size 25. Unlike d2, these values peak at n = 3 (0.8884) and fall after that.
        sngd3(2) = 0.8525
        sngd3(3) = 0.8884
        sngd3(4) = 0.8798
        sngd3(5) = 0.8641
        sngd3(6) = 0.848
        sngd3(7) = 0.8332
        sngd3(8) = 0.8198
        sngd3(9) = 0.8078
        sngd3(10) = 0.7971
        sngd3(11) = 0.7873
        sngd3(12) = 0.7785
        sngd3(13) = 0.7704
        sngd3(14) = 0.763
        sngd3(15) = 0.7562
        sngd3(16) = 0.7499
        sngd3(17) = 0.7441
        sngd3(18) = 0.7386
        sngd3(19) = 0.7335
        sngd3(20) = 0.7287
        sngd3(21) = 0.7242
        sngd3(22) = 0.7199
        sngd3(23) = 0.7159
        sngd3(24) = 0.7121
        sngd3(25) = 0.7084
        sngd3(26) = 0.7084
        sngd3(27) = 0.7084
        sngd3(28) = 0.7084
        sngd3(29) = 0.7084
        sngd3(30) = 0.6926
        sngd3(31) = 0.6926
        sngd3(32) = 0.6926
        sngd3(33) = 0.6926
        sngd3(34) = 0.6926
        sngd3(35) = 0.6799
        sngd3(36) = 0.6799
        sngd3(37) = 0.6799
        sngd3(38) = 0.6799
        sngd3(39) = 0.6799
        sngd3(40) = 0.6692
        sngd3(41) = 0.6692
        sngd3(42) = 0.6692
        sngd3(43) = 0.6692
        sngd3(44) = 0.6692
        sngd3(45) = 0.6601
        sngd3(46) = 0.6601
        sngd3(47) = 0.6601
        sngd3(48) = 0.6601
        sngd3(49) = 0.6601
        sngd3(50) = 0.6521
        sngd3(51) = 0.6521
        sngd3(52) = 0.6521
        sngd3(53) = 0.6521
        sngd3(54) = 0.6521
        sngd3(55) = 0.6452
        sngd3(56) = 0.6452
        sngd3(57) = 0.6452
        sngd3(58) = 0.6452
        sngd3(59) = 0.6452
        sngd3(60) = 0.6389
        sngd3(61) = 0.6389
        sngd3(62) = 0.6389
        sngd3(63) = 0.6389
        sngd3(64) = 0.6389
        sngd3(65) = 0.6337
        sngd3(66) = 0.6337
        sngd3(67) = 0.6337
        sngd3(68) = 0.6337
        sngd3(69) = 0.6337
        sngd3(70) = 0.6283
        sngd3(71) = 0.6283
        sngd3(72) = 0.6283
        sngd3(73) = 0.6283
        sngd3(74) = 0.6283
        sngd3(75) = 0.6236
        sngd3(76) = 0.6236
        sngd3(77) = 0.6236
        sngd3(78) = 0.6236
        sngd3(79) = 0.6236
        sngd3(80) = 0.6194
        sngd3(81) = 0.6194
        sngd3(82) = 0.6194
        sngd3(83) = 0.6194
        sngd3(84) = 0.6194
        sngd3(85) = 0.6154
        sngd3(86) = 0.6154
        sngd3(87) = 0.6154
        sngd3(88) = 0.6154
        sngd3(89) = 0.6154
        sngd3(90) = 0.6118
        sngd3(91) = 0.6118
        sngd3(92) = 0.6118
        sngd3(93) = 0.6118
        sngd3(94) = 0.6118
        sngd3(95) = 0.6084
        sngd3(96) = 0.6084
        sngd3(97) = 0.6084
        sngd3(98) = 0.6084
        sngd3(99) = 0.6084
        sngd3(100) = 0.6052
        ' Values rise toward 1 as size grows, so the correction matters most for small subgroups.
        ' At n = 2 an average standard deviation is divided by 0.7979; at n = 100 only by 0.9975.
        sngC4(2) = 0.7979
        sngC4(3) = 0.8862
        sngC4(4) = 0.9213
        sngC4(5) = 0.94
        sngC4(6) = 0.9515
        sngC4(7) = 0.9594
        sngC4(8) = 0.965
        sngC4(9) = 0.9693
        sngC4(10) = 0.9727
        sngC4(11) = 0.9754
        sngC4(12) = 0.9776
        sngC4(13) = 0.9794
        sngC4(14) = 0.981
        sngC4(15) = 0.9823
        sngC4(16) = 0.9835
        sngC4(17) = 0.9845
        sngC4(18) = 0.9854
        sngC4(19) = 0.9862
        sngC4(20) = 0.9869
        sngC4(21) = 0.9876
        sngC4(22) = 0.9882
        sngC4(23) = 0.9887
        sngC4(24) = 0.9892
        sngC4(25) = 0.9896
        sngC4(26) = 0.9896
        sngC4(27) = 0.9896
        sngC4(28) = 0.9896
        sngC4(29) = 0.9896
        sngC4(30) = 0.9914
        sngC4(31) = 0.9914
        sngC4(32) = 0.9914
        sngC4(33) = 0.9914
        sngC4(34) = 0.9914
        sngC4(35) = 0.9927
        sngC4(36) = 0.9927
        sngC4(37) = 0.9927
        sngC4(38) = 0.9927
        sngC4(39) = 0.9927
        sngC4(40) = 0.9936
        sngC4(41) = 0.9936
        sngC4(42) = 0.9936
        sngC4(43) = 0.9936
        sngC4(44) = 0.9936
        sngC4(45) = 0.9943
        sngC4(46) = 0.9943
        sngC4(47) = 0.9943
        sngC4(48) = 0.9943
        sngC4(49) = 0.9943
        sngC4(50) = 0.9949
        sngC4(51) = 0.9949
        sngC4(52) = 0.9949
        sngC4(53) = 0.9949
        sngC4(54) = 0.9949
        sngC4(55) = 0.9954
        sngC4(56) = 0.9954
        sngC4(57) = 0.9954
        sngC4(58) = 0.9954
        sngC4(59) = 0.9954
        sngC4(60) = 0.9958
        sngC4(61) = 0.9958
        sngC4(62) = 0.9958
        sngC4(63) = 0.9958
        sngC4(64) = 0.9958
        sngC4(65) = 0.9961
        sngC4(66) = 0.9961
        sngC4(67) = 0.9961
        sngC4(68) = 0.9961
        sngC4(69) = 0.9961
        sngC4(70) = 0.9964
        sngC4(71) = 0.9964
        sngC4(72) = 0.9964
        sngC4(73) = 0.9964
        sngC4(74) = 0.9964
        sngC4(75) = 0.9966
        sngC4(76) = 0.9966
        sngC4(77) = 0.9966
        sngC4(78) = 0.9966
        sngC4(79) = 0.9966
        sngC4(80) = 0.9968
        sngC4(81) = 0.9968
        sngC4(82) = 0.9968
        sngC4(83) = 0.9968
        sngC4(84) = 0.9968
        sngC4(85) = 0.997
        sngC4(86) = 0.997
        sngC4(87) = 0.997
        sngC4(88) = 0.997
        sngC4(89) = 0.997
        sngC4(90) = 0.9972
        sngC4(91) = 0.9972
        sngC4(92) = 0.9972
        sngC4(93) = 0.9972
        sngC4(94) = 0.9972
        sngC4(95) = 0.9973
        sngC4(96) = 0.9973
        sngC4(97) = 0.9973
        sngC4(98) = 0.9973
        sngC4(99) = 0.9973
        sngC4(100) = 0.9975
        ' Entries match 1 − 3·√(1 − C4²)/C4 rounded to two places, with negative results stored as
        ' 0. For n = 5, C4 = 0.94 gives 1 − 3 × 0.3412 / 0.94 ≈ −0.089, which is stored as 0.
        sngB3(2) = 0
        sngB3(3) = 0
        sngB3(4) = 0
        sngB3(5) = 0
        ' n = 6 is the first size where the formula turns positive: C4 = 0.9515 gives 1 − 3 ×
        ' 0.3077 / 0.9515 ≈ 0.03.
        sngB3(6) = 0.03
        sngB3(7) = 0.12
        sngB3(8) = 0.19
        sngB3(9) = 0.24
        sngB3(10) = 0.28
        sngB3(11) = 0.32
        sngB3(12) = 0.35
        sngB3(13) = 0.38
        sngB3(14) = 0.41
        sngB3(15) = 0.43
        sngB3(16) = 0.45
        sngB3(17) = 0.47
        sngB3(18) = 0.48
        sngB3(19) = 0.5
        sngB3(20) = 0.51
        sngB3(21) = 0.52
        sngB3(22) = 0.53
        sngB3(23) = 0.54
        sngB3(24) = 0.55
        sngB3(25) = 0.56
        sngB3(26) = 0.56
        sngB3(27) = 0.56
        sngB3(28) = 0.56
        sngB3(29) = 0.56
        sngB3(30) = 0.6
        sngB3(31) = 0.6
        sngB3(32) = 0.6
        sngB3(33) = 0.6
        sngB3(34) = 0.6
        sngB3(35) = 0.63
        sngB3(36) = 0.63
        sngB3(37) = 0.63
        sngB3(38) = 0.63
        sngB3(39) = 0.63
        sngB3(40) = 0.66
        sngB3(41) = 0.66
        sngB3(42) = 0.66
        sngB3(43) = 0.66
        sngB3(44) = 0.66
        sngB3(45) = 0.68
        sngB3(46) = 0.68
        sngB3(47) = 0.68
        sngB3(48) = 0.68
        sngB3(49) = 0.68
        sngB3(50) = 0.7
        sngB3(51) = 0.7
        sngB3(52) = 0.7
        sngB3(53) = 0.7
        sngB3(54) = 0.7
        sngB3(55) = 0.71
        sngB3(56) = 0.71
        sngB3(57) = 0.71
        sngB3(58) = 0.71
        sngB3(59) = 0.71
        sngB3(60) = 0.72
        sngB3(61) = 0.72
        sngB3(62) = 0.72
        sngB3(63) = 0.72
        sngB3(64) = 0.72
        sngB3(65) = 0.73
        sngB3(66) = 0.73
        sngB3(67) = 0.73
        sngB3(68) = 0.73
        sngB3(69) = 0.73
        sngB3(70) = 0.74
        sngB3(71) = 0.74
        sngB3(72) = 0.74
        sngB3(73) = 0.74
        sngB3(74) = 0.74
        sngB3(75) = 0.75
        sngB3(76) = 0.75
        sngB3(77) = 0.75
        sngB3(78) = 0.75
        sngB3(79) = 0.75
        sngB3(80) = 0.76
        sngB3(81) = 0.76
        sngB3(82) = 0.76
        sngB3(83) = 0.76
        sngB3(84) = 0.76
        sngB3(85) = 0.77
        sngB3(86) = 0.77
        sngB3(87) = 0.77
        sngB3(88) = 0.77
        sngB3(89) = 0.77
        ' Sizes 90 to 94 keep 0.77, the same as 85 to 89, so any lookup from 85 to 94 gets the
        ' same factor.
        sngB3(90) = 0.77
        sngB3(91) = 0.77
        sngB3(92) = 0.77
        sngB3(93) = 0.77
        sngB3(94) = 0.77
        sngB3(95) = 0.78
        sngB3(96) = 0.78
        sngB3(97) = 0.78
        sngB3(98) = 0.78
        sngB3(99) = 0.78
        sngB3(100) = 0.79
        ' Entries match 1 + 3·√(1 − C4²)/C4 rounded to two places. For n = 2, C4 = 0.7979 gives 1
        ' + 3 × 0.6028 / 0.7979 ≈ 3.27. Values fall toward 1 as size grows.
        sngB4(2) = 3.27
        sngB4(3) = 2.57
        sngB4(4) = 2.27
        sngB4(5) = 2.09
        sngB4(6) = 1.97
        sngB4(7) = 1.88
        sngB4(8) = 1.81
        sngB4(9) = 1.76
        sngB4(10) = 1.72
        sngB4(11) = 1.68
        sngB4(12) = 1.65
        sngB4(13) = 1.62
        sngB4(14) = 1.59
        sngB4(15) = 1.57
        sngB4(16) = 1.55
        sngB4(17) = 1.53
        sngB4(18) = 1.52
        sngB4(19) = 1.5
        sngB4(20) = 1.49
        sngB4(21) = 1.48
        sngB4(22) = 1.47
        sngB4(23) = 1.46
        sngB4(24) = 1.45
        sngB4(25) = 1.44
        sngB4(26) = 1.44
        sngB4(27) = 1.44
        sngB4(28) = 1.44
        sngB4(29) = 1.44
        sngB4(30) = 1.4
        sngB4(31) = 1.4
        sngB4(32) = 1.4
        sngB4(33) = 1.4
        sngB4(34) = 1.4
        sngB4(35) = 1.37
        sngB4(36) = 1.37
        sngB4(37) = 1.37
        sngB4(38) = 1.37
        sngB4(39) = 1.37
        sngB4(40) = 1.34
        sngB4(41) = 1.34
        sngB4(42) = 1.34
        sngB4(43) = 1.34
        sngB4(44) = 1.34
        sngB4(45) = 1.32
        sngB4(46) = 1.32
        sngB4(47) = 1.32
        sngB4(48) = 1.32
        sngB4(49) = 1.32
        sngB4(50) = 1.3
        sngB4(51) = 1.3
        sngB4(52) = 1.3
        sngB4(53) = 1.3
        sngB4(54) = 1.3
        sngB4(55) = 1.29
        sngB4(56) = 1.29
        sngB4(57) = 1.29
        sngB4(58) = 1.29
        sngB4(59) = 1.29
        sngB4(60) = 1.28
        sngB4(61) = 1.28
        sngB4(62) = 1.28
        sngB4(63) = 1.28
        sngB4(64) = 1.28
        sngB4(65) = 1.27
        sngB4(66) = 1.27
        sngB4(67) = 1.27
        sngB4(68) = 1.27
        sngB4(69) = 1.27
        sngB4(70) = 1.26
        sngB4(71) = 1.26
        sngB4(72) = 1.26
        sngB4(73) = 1.26
        sngB4(74) = 1.26
        sngB4(75) = 1.25
        sngB4(76) = 1.25
        sngB4(77) = 1.25
        sngB4(78) = 1.25
        sngB4(79) = 1.25
        sngB4(80) = 1.24
        sngB4(81) = 1.24
        sngB4(82) = 1.24
        sngB4(83) = 1.24
        sngB4(84) = 1.24
        sngB4(85) = 1.23
        sngB4(86) = 1.23
        sngB4(87) = 1.23
        sngB4(88) = 1.23
        sngB4(89) = 1.23
        ' As in sngB3, sizes 85 to 94 share one value here.
        sngB4(90) = 1.23
        sngB4(91) = 1.23
        sngB4(92) = 1.23
        sngB4(93) = 1.23
        sngB4(94) = 1.23
        sngB4(95) = 1.22
        sngB4(96) = 1.22
        sngB4(97) = 1.22
        sngB4(98) = 1.22
        sngB4(99) = 1.22
        sngB4(100) = 1.21
        ' Entries match C4 − 3·√(1 − C4²) rounded, with negative results stored as 0. For n = 5,
        ' 0.94 − 3 × 0.3412 ≈ −0.08, stored as 0. For n = 6, 0.9515 − 0.923 ≈ 0.03.
        sngB5(2) = 0
        sngB5(3) = 0
        sngB5(4) = 0
        sngB5(5) = 0
        sngB5(6) = 0.03
        sngB5(7) = 0.11
        sngB5(8) = 0.18
        sngB5(9) = 0.23
        sngB5(10) = 0.28
        sngB5(11) = 0.31
        sngB5(12) = 0.35
        sngB5(13) = 0.37
        sngB5(14) = 0.4
        sngB5(15) = 0.42
        sngB5(16) = 0.44
        sngB5(17) = 0.46
        sngB5(18) = 0.48
        sngB5(19) = 0.49
        sngB5(20) = 0.5
        sngB5(21) = 0.52
        sngB5(22) = 0.53
        sngB5(23) = 0.54
        sngB5(24) = 0.55
        sngB5(25) = 0.56
        sngB5(26) = 0.56
        sngB5(27) = 0.56
        sngB5(28) = 0.56
        sngB5(29) = 0.56
        sngB5(30) = 0.6
        sngB5(31) = 0.6
        sngB5(32) = 0.6
        sngB5(33) = 0.6
        sngB5(34) = 0.6
        sngB5(35) = 0.63
        sngB5(36) = 0.63
        sngB5(37) = 0.63
        sngB5(38) = 0.63
        sngB5(39) = 0.63
        sngB5(40) = 0.66
        sngB5(41) = 0.66
        sngB5(42) = 0.66
        sngB5(43) = 0.66
        sngB5(44) = 0.66
        sngB5(45) = 0.68
        sngB5(46) = 0.68
        sngB5(47) = 0.68
        sngB5(48) = 0.68
        sngB5(49) = 0.68
        sngB5(50) = 0.69
        sngB5(51) = 0.69
        sngB5(52) = 0.69
        sngB5(53) = 0.69
        sngB5(54) = 0.69
        sngB5(55) = 0.71
        sngB5(56) = 0.71
        sngB5(57) = 0.71
        sngB5(58) = 0.71
        sngB5(59) = 0.71
        sngB5(60) = 0.72
        sngB5(61) = 0.72
        sngB5(62) = 0.72
        sngB5(63) = 0.72
        sngB5(64) = 0.72
        sngB5(65) = 0.73
        sngB5(66) = 0.73
        sngB5(67) = 0.73
        sngB5(68) = 0.73
        sngB5(69) = 0.73
        sngB5(70) = 0.74
        sngB5(71) = 0.74
        sngB5(72) = 0.74
        sngB5(73) = 0.74
        sngB5(74) = 0.74
        sngB5(75) = 0.75
        sngB5(76) = 0.75
        sngB5(77) = 0.75
        sngB5(78) = 0.75
        sngB5(79) = 0.75
        sngB5(80) = 0.76
        sngB5(81) = 0.76
        sngB5(82) = 0.76
        sngB5(83) = 0.76
        sngB5(84) = 0.76
        sngB5(85) = 0.77
        sngB5(86) = 0.77
        sngB5(87) = 0.77
        sngB5(88) = 0.77
        sngB5(89) = 0.77
        sngB5(90) = 0.77
        sngB5(91) = 0.77
        sngB5(92) = 0.77
        sngB5(93) = 0.77
        sngB5(94) = 0.77
        sngB5(95) = 0.78
        sngB5(96) = 0.78
        sngB5(97) = 0.78
        sngB5(98) = 0.78
        sngB5(99) = 0.78
        ' Size 100 keeps 0.78 from the 95 block, so sizes 95 to 100, and any larger size, all
        ' return 0.78.
        sngB5(100) = 0.78
        ' Entries match C4 + 3·√(1 − C4²). For n = 2, 0.7979 + 3 × 0.6028 ≈ 2.61. These are the
        ' values the default property returns.
        sngB6(2) = 2.61
        sngB6(3) = 2.28
        sngB6(4) = 2.09
        sngB6(5) = 1.96
        sngB6(6) = 1.87
        sngB6(7) = 1.81
        sngB6(8) = 1.75
        sngB6(9) = 1.71
        sngB6(10) = 1.67
        sngB6(11) = 1.64
        sngB6(12) = 1.61
        sngB6(13) = 1.59
        sngB6(14) = 1.56
        sngB6(15) = 1.54
        sngB6(16) = 1.53
        sngB6(17) = 1.51
        sngB6(18) = 1.5
        sngB6(19) = 1.48
        sngB6(20) = 1.47
        sngB6(21) = 1.46
        sngB6(22) = 1.45
        sngB6(23) = 1.44
        sngB6(24) = 1.43
        sngB6(25) = 1.42
        sngB6(26) = 1.42
        sngB6(27) = 1.42
        sngB6(28) = 1.42
        sngB6(29) = 1.42
        sngB6(30) = 1.38
        sngB6(31) = 1.38
        sngB6(32) = 1.38
        sngB6(33) = 1.38
        sngB6(34) = 1.38
        sngB6(35) = 1.36
        sngB6(36) = 1.36
        sngB6(37) = 1.36
        sngB6(38) = 1.36
        sngB6(39) = 1.36
        sngB6(40) = 1.33
        sngB6(41) = 1.33
        sngB6(42) = 1.33
        sngB6(43) = 1.33
        sngB6(44) = 1.33
        sngB6(45) = 1.31
        sngB6(46) = 1.31
        sngB6(47) = 1.31
        sngB6(48) = 1.31
        sngB6(49) = 1.31
        sngB6(50) = 1.3
        sngB6(51) = 1.3
        sngB6(52) = 1.3
        sngB6(53) = 1.3
        sngB6(54) = 1.3
        sngB6(55) = 1.28
        sngB6(56) = 1.28
        sngB6(57) = 1.28
        sngB6(58) = 1.28
        sngB6(59) = 1.28
        sngB6(60) = 1.27
        sngB6(61) = 1.27
        sngB6(62) = 1.27
        sngB6(63) = 1.27
        sngB6(64) = 1.27
        sngB6(65) = 1.26
        sngB6(66) = 1.26
        sngB6(67) = 1.26
        sngB6(68) = 1.26
        sngB6(69) = 1.26
        sngB6(70) = 1.25
        sngB6(71) = 1.25
        sngB6(72) = 1.25
        sngB6(73) = 1.25
        sngB6(74) = 1.25
        sngB6(75) = 1.24
        sngB6(76) = 1.24
        sngB6(77) = 1.24
        sngB6(78) = 1.24
        sngB6(79) = 1.24
        ' Sizes 80 to 84 keep 1.24, the same as 75 to 79.
        sngB6(80) = 1.24
        sngB6(81) = 1.24
        sngB6(82) = 1.24
        sngB6(83) = 1.24
        sngB6(84) = 1.24
        sngB6(85) = 1.23
        sngB6(86) = 1.23
        sngB6(87) = 1.23
        sngB6(88) = 1.23
        sngB6(89) = 1.23
        sngB6(90) = 1.22
        sngB6(91) = 1.22
        sngB6(92) = 1.22
        sngB6(93) = 1.22
        sngB6(94) = 1.22
        ' Sizes 95 to 99 keep 1.22 from the 90 block; only 100 steps down to 1.21.
        sngB6(95) = 1.22
        sngB6(96) = 1.22
        sngB6(97) = 1.22
        sngB6(98) = 1.22
        sngB6(99) = 1.22
        sngB6(100) = 1.21
    End Sub

    ''' <summary>
    ''' ReadOnly value d2
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>d2</value>
    ''' <returns>d2</returns>
    Public ReadOnly Property d2(ByVal GroupSize As Integer) As Single
        Get
            ' Clamps the size into 2 to 100 before indexing, because slots 0 and 1 are never
            ' filled and 101 or more lies outside the array. So d2(0), d2(-3) and d2(1) all return
            ' 1.128, and d2(250) returns 5.015. GroupSize is ByVal, so changing it here leaves the
            ' caller's variable untouched.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' Reads the table directly with no interpolation. A size inside a stepped block, such
            ' as 42, returns the value filled in for 40, which is 4.322.
            Return sngd2(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value d3
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>d3</value>
    ''' <returns>d3</returns>
    Public ReadOnly Property d3(ByVal GroupSize As Integer) As Single
        Get
            ' Same clamp as d2: sizes under 2 read the n = 2 value 0.8525, and sizes over 100 read
            ' 0.6052.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' Because d3 is not monotone, d3(2) = 0.8525 is smaller than d3(3) = 0.8884, so
            ' callers cannot assume the factor shrinks with size.
            Return sngd3(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value C4
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>C4</value>
    ''' <returns>C4</returns>
    Public ReadOnly Property C4(ByVal GroupSize As Integer) As Single
        Get
            ' The clamp keeps C4 from ever returning the 0 held in slots 0 and 1. A Single
            ' division by that 0 would give infinity.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' C4(10) returns 0.9727; because of the clamp, C4(1) returns the n = 2 value 0.7979.
            Return sngC4(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value B3
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>B3</value>
    ''' <returns>B3</returns>
    Public ReadOnly Property B3(ByVal GroupSize As Integer) As Single
        Get
            ' The clamp maps sizes below 2 to the n = 2 entry, which is 0, so B3(1) and B3(0) both
            ' return 0.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' For example, B3(12) returns 0.35; with an average standard deviation of 2 the lower
            ' limit is 0.35 × 2 = 0.7.
            Return sngB3(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value B4
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>B4</value>
    ''' <returns>B4</returns>
    Public ReadOnly Property B4(ByVal GroupSize As Integer) As Single
        Get
            ' Sizes outside 2 to 100 are pulled to the nearest end: B4(1) returns 3.27 and B4(500)
            ' returns 1.21.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' Paired with B3 for the same size this gives both limits: n = 12 with an average of 2
            ' gives an upper limit of 1.65 × 2 = 3.3.
            Return sngB4(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value B5
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>B5</value>
    ''' <returns>B5</returns>
    Public ReadOnly Property B5(ByVal GroupSize As Integer) As Single
        Get
            ' Same clamp. B5 is 0 for every size up to 5, including the clamped values below 2.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' B5(20) returns 0.5, so with a known sigma of 4 the lower limit is 2.
            Return sngB5(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly value B6
    ''' </summary>
    ''' <param name="GroupSize">Sample size</param>
    ''' <value>B6</value>
    ''' <returns>B6</returns>
    Default Public ReadOnly Property B6(ByVal GroupSize As Integer) As Single
        Get
            ' Declared Default, so an instance can be indexed directly: for p As New Parameter,
            ' p(5) is the same as p.B6(5) and returns 1.96. The clamp matches the other lookups.
            If GroupSize < 2 Then
                GroupSize = 2
            ElseIf GroupSize > 100 Then
                GroupSize = 100
            End If
            ' B6(20) returns 1.47; with sigma 4 the upper limit is 5.88, which pairs with B5(20)
            ' for the lower one.
            Return sngB6(GroupSize)
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' Fills all seven tables once per instance. Every property only reads them, so without
        ' this call each lookup would return 0. Each Parameter object builds and holds its own
        ' copy of the tables.
        ParameterTable()
    End Sub

End Class
