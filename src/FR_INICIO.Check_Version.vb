Imports System
Imports System.IO.Ports
Imports System.Data.SqlClient
Imports System.Management
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports System.Net.Mail
Imports MailKit
Imports MailKit.Net.Smtp
Imports MimeKit

Partial Public Class FR_INICIO

    ''' <summary>
    ''' Brings the stored data version up to the newest one this build knows. It compares MiVersion
    ''' against each version string in ascending order and calls the matching step. The method reads
    ''' MiVersion and sets Comprobando_Version. It does not choose a version itself: the starting
    ''' point is whatever MiVersion holds after Open_Version returns.
    ''' </summary>
    Private Sub Check_Version()

        ' This flag only gates the developer notice at the end. It is not read or changed anywhere
        ' between here and that check.
        Dim Ver_Distribuida As Boolean = False

        ' Raised before any step runs and lowered only on the last line of this method. Code that
        ' looks at Comprobando_Version sees True for the whole chain and while the closing notice
        ' is open. Nothing here is wrapped in Try/Finally. If any step throws, the exception
        ' leaves this method with the flag still True and the later blocks not evaluated.
        Comprobando_Version = True

        ' The logged value is read before Open_Version is called. It is whatever MiVersion held at
        ' that moment, not necessarily the value the chain below starts from.
        Depura("Comprobando versión .... Versión actual : " & MiVersion, False)


        ' Declared without a value, so it starts as False when handed to Open_Version. It is not
        ' read again in this method.
        Dim NoMarcas As Boolean


        ' Must stay ahead of the first version check. Every If below compares against MiVersion as
        ' it stands after this call, and the chain never goes back to re-read it.
        Open_Version(NoMarcas)


        'Rama Master

        If MiVersion = "7.000" Then
            ' Each step is its own If, not an ElseIf, and each re-reads MiVersion. If a step
            ' leaves MiVersion at the next version string, the next block matches in the same
            ' pass. For example, starting at "7.000", Version_00_01 then Version_01_02 and so on
            ' all run in one call. Blocks must stay in ascending order. A block placed above the
            ' one that produces its version would never be reached in the same pass.
            Version_00_01()
        End If
        ' Matching is exact string equality, not a numeric comparison. "7.1" or "7.01" match
        ' nothing, and a MiVersion that is not in this list runs no step at all. The method then
        ' ends with the version unchanged by this chain.
        If MiVersion = "7.001" Then
            ' Step method names use plain numbers while the compared strings are zero-padded to
            ' three digits. "7.001" calls Version_01_02, and "7.099" calls Version_99_100. When
            ' adding a block, copy the string format from the neighbouring lines rather than from
            ' the method name.
            Version_01_02()
        End If
        ' Equality here is exact text, so whitespace and extra characters count. Suppose
        ' Version_01_02 left MiVersion as "7.002 " with a trailing space, or as "7.0020". Then
        ' this test would be false, and so would every test below, because none of those literals
        ' carries such text either. The call would end after two steps, clear the flag and raise
        ' no error, and nothing here would report that the chain stopped early. Whatever writes
        ' MiVersion has to produce exactly the characters used in these literals.
        If MiVersion = "7.002" Then
            Version_02_03()
        End If
        ' When MiVersion holds Nothing, the Visual Basic = operator compares it as an empty
        ' string, so this test and every other one in the chain are false. No step runs, and these
        ' comparisons raise no exception. The method goes straight on to the notice check and
        ' clears Comprobando_Version. The outcome is the same as for any unknown string, so this
        ' method's behaviour alone cannot tell an empty version apart from an unrecognised one.
        If MiVersion = "7.003" Then
            Version_03_04()
        End If
        ' The comparison mode for these tests comes from the Option Compare setting in force for
        ' this file or project. The literals contain only ASCII digits and a point, and values
        ' written in that same form compare alike under Binary and under Text. Switching the
        ' setting would therefore not change which block such a value matches. Only the character
        ' sequence matters, which is why padding, the separator and the length are the things a
        ' writer of MiVersion has to get right.
        If MiVersion = "7.004" Then
            Version_04_05()
        End If
        If MiVersion = "7.005" Then
            Version_05_06()
        End If
        ' Every call walks the whole list from top to bottom, even when the stored version is
        ' already past the last block. A call with nothing to do still makes more than a thousand
        ' short string comparisons before it reaches the notice check. That is small next to any
        ' single step. The cost still grows by one comparison for every block appended, and it is
        ' paid on every call of this method.
        If MiVersion = "7.006" Then
            Version_06_07()
        End If
        If MiVersion = "7.007" Then
            Version_07_08()
        End If
        If MiVersion = "7.008" Then
            Version_08_09()
        End If
        ' This is the first carry in the padded strings. To get the string for the next block, add
        ' one to the integer after the point and write it back with at least three digits: 9 + 1 =
        ' 10 gives "010", so the next test reads "7.010". Written without padding, the integer
        ' would give "7.10", and no block tests that string. A step that stored it would end the
        ' chain for that call, with no error and the version parked on "7.10".
        If MiVersion = "7.009" Then
            Version_09_10()
        End If
        ' For the first hundred blocks, the step name keeps only the last two digits of the tested
        ' string: "7.010" calls Version_10_11 and "7.045" calls Version_45_46. To go from a step
        ' name back to its version, prefix "7.0" for these blocks only. So Version_10_11 belongs
        ' to "7.010", not to "7.10" or "7.1". From "7.100" on, the name and the string use the
        ' same digits.
        If MiVersion = "7.010" Then
            Version_10_11()
        End If
        If MiVersion = "7.011" Then
            Version_11_12()
        End If
        If MiVersion = "7.012" Then
            Version_12_13()
        End If
        If MiVersion = "7.013" Then
            Version_13_14()
        End If
        If MiVersion = "7.014" Then
            Version_14_15()
        End If
        If MiVersion = "7.015" Then
            Version_15_16()
        End If
        If MiVersion = "7.016" Then
            Version_16_17()
        End If
        If MiVersion = "7.017" Then
            Version_17_18()
        End If
        If MiVersion = "7.018" Then
            Version_18_19()
        End If
        ' When the stored version is "7.019", the nineteen tests for "7.000" to "7.018" are all
        ' false, and this is the first block to run. Earlier steps are not rerun or checked. The
        ' chain relies only on the stored string to tell which steps were already applied. A value
        ' that claims a later version than the data really has makes the chain pass over the
        ' skipped steps, in this call and in any later call that starts from the same value.
        If MiVersion = "7.019" Then
            Version_19_20()
        End If
        ' This method never assigns MiVersion itself. The value changes only through Open_Version,
        ' before the chain, and through the step methods, inside it. So when a call stops at some
        ' block, the string that failed the next test was left by the last step that ran, or by
        ' Open_Version if no step ran at all.
        If MiVersion = "7.020" Then
            Version_20_21()
        End If
        If MiVersion = "7.021" Then
            Version_21_22()
        End If
        If MiVersion = "7.022" Then
            Version_22_23()
        End If
        If MiVersion = "7.023" Then
            Version_23_24()
        End If
        If MiVersion = "7.024" Then
            Version_24_25()
        End If
        If MiVersion = "7.025" Then
            Version_25_26()
        End If
        If MiVersion = "7.026" Then
            Version_26_27()
        End If
        If MiVersion = "7.027" Then
            Version_27_28()
        End If
        If MiVersion = "7.028" Then
            Version_28_29()
        End If
        ' When a later step throws, this method does not undo the work of earlier ones. Take a
        ' start at "7.027". Version_27_28 and Version_28_29 have already finished before
        ' Version_29_30 is called. If that call throws, the exception leaves Check_Version with
        ' the effects of those two steps in place, and MiVersion holds whatever the three steps
        ' left in it. Nothing in this method rolls that partial progress back or records how far
        ' it got.
        If MiVersion = "7.029" Then
            Version_29_30()
        End If
        If MiVersion = "7.030" Then
            Version_30_31()
        End If
        If MiVersion = "7.031" Then
            Version_31_32()
        End If
        If MiVersion = "7.032" Then
            Version_32_33()
        End If
        If MiVersion = "7.033" Then
            Version_33_34()
        End If
        If MiVersion = "7.034" Then
            Version_34_35()
        End If
        If MiVersion = "7.035" Then
            Version_35_36()
        End If
        If MiVersion = "7.036" Then
            Version_36_37()
        End If
        If MiVersion = "7.037" Then
            Version_37_38()
        End If
        If MiVersion = "7.038" Then
            Version_38_39()
        End If
        If MiVersion = "7.039" Then
            Version_39_40()
        End If
        If MiVersion = "7.040" Then
            Version_40_41()
        End If
        If MiVersion = "7.041" Then
            Version_41_42()
        End If
        If MiVersion = "7.042" Then
            Version_42_43()
        End If
        If MiVersion = "7.043" Then
            Version_43_44()
        End If
        If MiVersion = "7.044" Then
            Version_44_45()
        End If
        If MiVersion = "7.045" Then
            Version_45_46()
        End If
        ' With three padded digits after the point, text order, numeric order and block order all
        ' agree from "7.000" to "7.999". For example, "7.046" follows "7.045" however the two are
        ' compared, and Val gives 7.045 and 7.046. Within that range, the placement of a block can
        ' be checked by sorting the literals. That check stops working once the four-digit strings
        ' begin.
        If MiVersion = "7.046" Then
            Version_46_47()
        End If
        If MiVersion = "7.047" Then
            Version_47_48()
        End If
        If MiVersion = "7.048" Then
            Version_48_49()
        End If
        If MiVersion = "7.049" Then
            Version_49_50()
        End If
        If MiVersion = "7.050" Then
            Version_50_51()
        End If
        If MiVersion = "7.051" Then
            Version_51_52()
        End If
        If MiVersion = "7.052" Then
            Version_52_53()
        End If
        If MiVersion = "7.053" Then
            Version_53_54()
        End If
        If MiVersion = "7.054" Then
            Version_54_55()
        End If
        If MiVersion = "7.055" Then
            Version_55_56()
        End If
        If MiVersion = "7.056" Then
            Version_56_57()
        End If
        If MiVersion = "7.057" Then
            Version_57_58()
        End If
        If MiVersion = "7.058" Then
            Version_58_59()
        End If
        ' Every literal begins with "7.", so the chain only recognises versions with that leading
        ' part. A stored "8.000" or "6.999" matches no block. No step runs, MiVersion keeps the
        ' value Open_Version gave it, and the method ends normally with no message about the
        ' unknown value. A version with any other leading number would need blocks of its own
        ' before this method could act on it.
        If MiVersion = "7.059" Then
            Version_59_60()
        End If
        If MiVersion = "7.060" Then
            Version_60_61()
        End If
        If MiVersion = "7.061" Then
            Version_61_62()
        End If
        If MiVersion = "7.062" Then
            Version_62_63()
        End If
        If MiVersion = "7.063" Then
            Version_63_64()
        End If
        If MiVersion = "7.064" Then
            Version_64_65()
        End If
        If MiVersion = "7.065" Then
            Version_65_66()
        End If
        If MiVersion = "7.066" Then
            Version_66_67()
        End If
        If MiVersion = "7.067" Then
            Version_67_68()
        End If
        If MiVersion = "7.068" Then
            Version_68_69()
        End If
        If MiVersion = "7.069" Then
            Version_69_70()
        End If
        If MiVersion = "7.070" Then
            Version_70_71()
        End If
        If MiVersion = "7.071" Then
            Version_71_72()
        End If
        If MiVersion = "7.072" Then
            Version_72_73()
        End If
        If MiVersion = "7.073" Then
            Version_73_74()
        End If
        If MiVersion = "7.074" Then
            Version_74_75()
        End If
        If MiVersion = "7.075" Then
            Version_75_76()
        End If
        If MiVersion = "7.076" Then
            Version_76_77()
        End If
        If MiVersion = "7.077" Then
            Version_77_78()
        End If
        If MiVersion = "7.078" Then
            Version_78_79()
        End If
        ' The point in every literal is a plain period. Suppose the version were produced by
        ' formatting a number under a culture that uses a comma as decimal separator. MiVersion
        ' could then read "7,079", which matches nothing, and the chain would stop before this
        ' block with no error. Keeping MiVersion as literal text, never converting it to and from
        ' a number, keeps the match independent of regional settings.
        If MiVersion = "7.079" Then
            Version_79_80()
        End If
        If MiVersion = "7.080" Then
            Version_80_81()
        End If
        If MiVersion = "7.081" Then
            Version_81_82()
        End If
        If MiVersion = "7.082" Then
            Version_82_83()
        End If
        If MiVersion = "7.083" Then
            Version_83_84()
        End If
        If MiVersion = "7.084" Then
            Version_84_85()
        End If
        If MiVersion = "7.085" Then
            Version_85_86()
        End If
        If MiVersion = "7.086" Then
            Version_86_87()
        End If
        If MiVersion = "7.087" Then
            Version_87_88()
        End If
        If MiVersion = "7.088" Then
            Version_88_89()
        End If
        If MiVersion = "7.089" Then
            Version_89_90()
        End If
        If MiVersion = "7.090" Then
            Version_90_91()
        End If
        If MiVersion = "7.091" Then
            Version_91_92()
        End If
        If MiVersion = "7.092" Then
            Version_92_93()
        End If
        If MiVersion = "7.093" Then
            Version_93_94()
        End If
        If MiVersion = "7.094" Then
            Version_94_95()
        End If
        If MiVersion = "7.095" Then
            Version_95_96()
        End If
        If MiVersion = "7.096" Then
            Version_96_97()
        End If
        If MiVersion = "7.097" Then
            Version_97_98()
        End If
        If MiVersion = "7.098" Then
            Version_98_99()
        End If
        ' A step that returns without changing MiVersion stops all progress for the rest of the
        ' call. If Version_98_99 left "7.098" in place, this test and every later one would be
        ' false, since no later block tests "7.098". The method would end with only the steps
        ' before it applied. A later call would try Version_98_99 again only if Open_Version then
        ' reports "7.098".
        If MiVersion = "7.099" Then
            ' From here the step names use three-digit numbers, Version_99_100. The string
            ' compared on the next block is "7.100", still three digits after the point.
            Version_99_100()
        End If
        If MiVersion = "7.100" Then
            ' "7.100" and "7.1000" are different strings, and each matches only its own block. The
            ' zero-padding keeps "7.100" from being confused with "7.1" or "7.10", which no block
            ' checks.
            Version_100_101()
        End If
        ' From this block on, the step name is the three digits after the point followed by the
        ' next integer: "7.101" calls Version_101_102, and "7.250" calls Version_250_251. A new
        ' block can be checked by eye against that rule: the first number in the name equals the
        ' digits after "7.", and the second is one higher. The same rule holds for the four-digit
        ' blocks further down, for example "7.1050" calls Version_1050_1051.
        If MiVersion = "7.101" Then
            Version_101_102()
        End If
        If MiVersion = "7.102" Then
            Version_102_103()
        End If
        If MiVersion = "7.103" Then
            Version_103_104()
        End If
        If MiVersion = "7.104" Then
            Version_104_105()
        End If
        If MiVersion = "7.105" Then
            Version_105_106()
        End If
        If MiVersion = "7.106" Then
            Version_106_107()
        End If
        If MiVersion = "7.107" Then
            Version_107_108()
        End If
        If MiVersion = "7.108" Then
            Version_108_109()
        End If
        If MiVersion = "7.109" Then
            Version_109_110()
        End If
        ' Comparing by text is what keeps this block apart from the one for "7.1100" further down.
        ' As numbers, "7.110" and "7.1100" are both 7.11. A numeric test would stop here first and
        ' call Version_110_111 for data that is really at 1100. As text, "7.1100" has six
        ' characters against five here, so the equality fails and only the later block matches it.
        If MiVersion = "7.110" Then
            Version_110_111()
        End If
        If MiVersion = "7.111" Then
            Version_111_112()
        End If
        If MiVersion = "7.112" Then
            Version_112_113()
        End If
        If MiVersion = "7.113" Then
            Version_113_114()
        End If
        If MiVersion = "7.114" Then
            Version_114_115()
        End If
        If MiVersion = "7.115" Then
            Version_115_116()
        End If
        If MiVersion = "7.116" Then
            Version_116_117()
        End If
        If MiVersion = "7.117" Then
            Version_117_118()
        End If
        If MiVersion = "7.118" Then
            Version_118_119()
        End If
        If MiVersion = "7.119" Then
            Version_119_120()
        End If
        If MiVersion = "7.120" Then
            Version_120_121()
        End If
        ' Each step is called with no arguments, and nothing is read back from it on return. The
        ' only state a step shares with this method is class-level state such as MiVersion. The
        ' local NoMarcas handed to Open_Version is out of reach of every step. Any step that
        ' depends on that outcome has to get it from somewhere other than this method.
        If MiVersion = "7.121" Then
            Version_121_122()
        End If
        If MiVersion = "7.122" Then
            Version_122_123()
        End If
        If MiVersion = "7.123" Then
            Version_123_124()
        End If
        If MiVersion = "7.124" Then
            Version_124_125()
        End If
        If MiVersion = "7.125" Then
            Version_125_126()
        End If
        If MiVersion = "7.126" Then
            Version_126_127()
        End If
        If MiVersion = "7.127" Then
            Version_127_128()
        End If
        If MiVersion = "7.128" Then
            Version_128_129()
        End If
        If MiVersion = "7.129" Then
            Version_129_130()
        End If
        If MiVersion = "7.130" Then
            Version_130_131()
        End If
        If MiVersion = "7.131" Then
            Version_131_132()
        End If
        If MiVersion = "7.132" Then
            Version_132_133()
        End If
        If MiVersion = "7.133" Then
            Version_133_134()
        End If
        If MiVersion = "7.134" Then
            Version_134_135()
        End If
        If MiVersion = "7.134" Then
            Version_134_135()
        End If
        If MiVersion = "7.135" Then
            Version_135_136()
        End If
        If MiVersion = "7.136" Then
            Version_136_137()
        End If
        If MiVersion = "7.137" Then
            Version_137_138()
        End If
        If MiVersion = "7.138" Then
            Version_138_139()
        End If
        If MiVersion = "7.139" Then
            Version_139_140()
        End If
        If MiVersion = "7.140" Then
            Version_140_141()
        End If
        If MiVersion = "7.141" Then
            Version_141_142()
        End If
        If MiVersion = "7.142" Then
            Version_142_143()
        End If
        If MiVersion = "7.143" Then
            ' The string test is the only gate before a step runs. Version_143_144 is called
            ' whenever MiVersion reads "7.143" at this point, with no check here that the changes
            ' made by earlier steps are actually present. Its preconditions are therefore whatever
            ' holds every time the stored version reads "7.143". That value may have come from
            ' Version_142_143 in this pass or from Open_Version at the start.
            Version_143_144()
        End If
        If MiVersion = "7.144" Then
            Version_144_145()
        End If
        If MiVersion = "7.145" Then
            Version_145_146()
        End If
        If MiVersion = "7.146" Then
            Version_146_147()
        End If
        If MiVersion = "7.147" Then
            Version_147_148()
        End If
        If MiVersion = "7.148" Then
            Version_148_149()
        End If
        If MiVersion = "7.149" Then
            Version_149_150()
        End If
        If MiVersion = "7.150" Then
            Version_150_151()
        End If
        If MiVersion = "7.151" Then
            Version_151_152()
        End If
        If MiVersion = "7.152" Then
            Version_152_153()
        End If
        If MiVersion = "7.153" Then
            Version_153_154()
        End If
        If MiVersion = "7.154" Then
            Version_154_155()
        End If
        If MiVersion = "7.155" Then
            Version_155_156()
        End If
        If MiVersion = "7.156" Then
            Version_156_157()
        End If
        If MiVersion = "7.157" Then
            Version_157_158()
        End If
        If MiVersion = "7.158" Then
            Version_158_159()
        End If
        If MiVersion = "7.159" Then
            Version_159_160()
        End If
        If MiVersion = "7.160" Then
            Version_160_161()
        End If
        If MiVersion = "7.161" Then
            Version_161_162()
        End If
        If MiVersion = "7.162" Then
            Version_162_163()
        End If
        If MiVersion = "7.163" Then
            Version_163_164()
        End If
        If MiVersion = "7.164" Then
            Version_164_165()
        End If
        If MiVersion = "7.165" Then
            Version_165_166()
        End If
        If MiVersion = "7.166" Then
            Version_166_167()
        End If
        If MiVersion = "7.167" Then
            Version_167_168()
        End If
        If MiVersion = "7.168" Then
            Version_168_169()
        End If
        If MiVersion = "7.169" Then
            Version_169_170()
        End If
        If MiVersion = "7.170" Then
            Version_170_171()
        End If
        If MiVersion = "7.171" Then
            Version_171_172()
        End If
        If MiVersion = "7.172" Then
            Version_172_173()
        End If
        If MiVersion = "7.173" Then
            Version_173_174()
        End If
        If MiVersion = "7.174" Then
            Version_174_175()
        End If
        If MiVersion = "7.175" Then
            Version_175_176()
        End If
        If MiVersion = "7.176" Then
            Version_176_177()
        End If
        If MiVersion = "7.177" Then
            Version_177_178()
        End If
        If MiVersion = "7.178" Then
            Version_178_179()
        End If
        If MiVersion = "7.179" Then
            Version_179_180()
        End If
        If MiVersion = "7.180" Then
            Version_180_181()
        End If
        If MiVersion = "7.181" Then
            Version_181_182()
        End If
        If MiVersion = "7.182" Then
            Version_182_183()
        End If
        If MiVersion = "7.183" Then
            Version_183_184()
        End If
        If MiVersion = "7.184" Then
            Version_184_185()
        End If
        If MiVersion = "7.185" Then
            Version_185_186()
        End If
        If MiVersion = "7.186" Then
            Version_186_187()
        End If
        If MiVersion = "7.187" Then
            Version_187_188()
        End If
        If MiVersion = "7.188" Then
            Version_188_189()
        End If
        If MiVersion = "7.189" Then
            Version_189_190()
        End If
        If MiVersion = "7.190" Then
            Version_190_191()
        End If
        If MiVersion = "7.191" Then
            Version_191_192()
        End If
        If MiVersion = "7.192" Then
            Version_192_193()
        End If
        If MiVersion = "7.193" Then
            Version_193_194()
        End If
        If MiVersion = "7.194" Then
            Version_194_195()
        End If
        If MiVersion = "7.195" Then
            Version_195_196()
        End If
        If MiVersion = "7.196" Then
            Version_196_197()
        End If
        If MiVersion = "7.197" Then
            Version_197_198()
        End If
        If MiVersion = "7.198" Then
            Version_198_199()
        End If
        If MiVersion = "7.199" Then
            Version_199_200()
        End If
        If MiVersion = "7.200" Then
            Version_200_201()
        End If
        If MiVersion = "7.201" Then
            Version_201_202()
        End If
        If MiVersion = "7.202" Then
            Version_202_203()
        End If
        If MiVersion = "7.203" Then
            Version_203_204()
        End If
        If MiVersion = "7.204" Then
            Version_204_205()
        End If
        If MiVersion = "7.205" Then
            Version_205_206()
        End If
        If MiVersion = "7.206" Then
            Version_206_207()
        End If
        If MiVersion = "7.207" Then
            Version_207_208()
        End If
        If MiVersion = "7.208" Then
            Version_208_209()
        End If
        If MiVersion = "7.209" Then
            Version_209_210()
        End If
        ' This method sets Comprobando_Version only twice: before Open_Version and after the last
        ' block. If a step such as Version_210_211 cleared it, code that reads the flag would see
        ' False for all the remaining steps, because nothing here raises it again between blocks.
        ' A step that set it to True would change nothing, since it is already True for the whole
        ' chain.
        If MiVersion = "7.210" Then
            Version_210_211()
        End If
        If MiVersion = "7.211" Then
            Version_211_212()
        End If
        If MiVersion = "7.212" Then
            Version_212_213()
        End If
        If MiVersion = "7.213" Then
            Version_213_214()
        End If
        If MiVersion = "7.214" Then
            Version_214_215()
        End If
        If MiVersion = "7.215" Then
            Version_215_216()
        End If
        If MiVersion = "7.216" Then
            Version_216_217()
        End If
        If MiVersion = "7.217" Then
            Version_217_218()
        End If
        If MiVersion = "7.218" Then
            Version_218_219()
        End If
        If MiVersion = "7.219" Then
            Version_219_220()
        End If
        If MiVersion = "7.220" Then
            Version_220_221()
        End If
        If MiVersion = "7.221" Then
            Version_221_222()
        End If
        If MiVersion = "7.222" Then
            Version_222_223()
        End If
        If MiVersion = "7.223" Then
            Version_223_224()
        End If
        If MiVersion = "7.224" Then
            Version_224_225()
        End If
        If MiVersion = "7.225" Then
            Version_225_226()
        End If
        If MiVersion = "7.226" Then
            Version_226_227()
        End If
        If MiVersion = "7.227" Then
            Version_227_228()
        End If
        If MiVersion = "7.228" Then
            Version_228_229()
        End If
        If MiVersion = "7.229" Then
            Version_229_230()
        End If
        If MiVersion = "7.230" Then
            Version_230_231()
        End If
        If MiVersion = "7.231" Then
            Version_231_232()
        End If
        If MiVersion = "7.232" Then
            Version_232_233()
        End If
        If MiVersion = "7.233" Then
            Version_233_234()
        End If
        If MiVersion = "7.234" Then
            Version_234_235()
        End If
        If MiVersion = "7.235" Then
            Version_235_236()
        End If
        If MiVersion = "7.236" Then
            Version_236_237()
        End If
        If MiVersion = "7.237" Then
            Version_237_238()
        End If
        If MiVersion = "7.238" Then
            Version_238_239()
        End If
        If MiVersion = "7.239" Then
            Version_239_240()
        End If
        If MiVersion = "7.240" Then
            Version_240_241()
        End If
        If MiVersion = "7.241" Then
            Version_241_242()
        End If
        If MiVersion = "7.242" Then
            Version_242_243()
        End If
        If MiVersion = "7.243" Then
            Version_243_244()
        End If
        If MiVersion = "7.244" Then
            Version_244_245()
        End If
        If MiVersion = "7.245" Then
            Version_245_246()
        End If
        If MiVersion = "7.246" Then
            Version_246_247()
        End If
        If MiVersion = "7.247" Then
            Version_247_248()
        End If
        If MiVersion = "7.248" Then
            Version_248_249()
        End If
        If MiVersion = "7.249" Then
            Version_249_250()
        End If
        If MiVersion = "7.250" Then
            Version_250_251()
        End If
        If MiVersion = "7.251" Then
            Version_251_252()
        End If
        If MiVersion = "7.252" Then
            Version_252_253()
        End If
        If MiVersion = "7.253" Then
            Version_253_254()
        End If
        If MiVersion = "7.254" Then
            Version_254_255()
        End If
        If MiVersion = "7.255" Then
            Version_255_256()
        End If
        If MiVersion = "7.256" Then
            Version_256_257()
        End If
        If MiVersion = "7.257" Then
            Version_257_258()
        End If
        If MiVersion = "7.258" Then
            Version_258_259()
        End If
        If MiVersion = "7.259" Then
            Version_259_260()
        End If
        If MiVersion = "7.260" Then
            Version_260_261()
        End If
        If MiVersion = "7.261" Then
            Version_261_262()
        End If
        If MiVersion = "7.262" Then
            Version_262_263()
        End If
        If MiVersion = "7.263" Then
            Version_263_264()
        End If
        If MiVersion = "7.264" Then
            Version_264_265()
        End If
        If MiVersion = "7.265" Then
            Version_265_266()
        End If
        If MiVersion = "7.266" Then
            Version_266_267()
        End If
        If MiVersion = "7.267" Then
            Version_267_268()
        End If
        If MiVersion = "7.268" Then
            Version_268_269()
        End If
        If MiVersion = "7.269" Then
            Version_269_270()
        End If
        If MiVersion = "7.270" Then
            Version_270_271()
        End If
        If MiVersion = "7.271" Then
            Version_271_272()
        End If
        If MiVersion = "7.272" Then
            Version_272_273()
        End If
        If MiVersion = "7.273" Then
            Version_273_274()
        End If
        If MiVersion = "7.274" Then
            Version_274_275()
        End If
        If MiVersion = "7.275" Then
            Version_275_276()
        End If
        If MiVersion = "7.276" Then
            Version_276_277()
        End If
        If MiVersion = "7.277" Then
            Version_277_278()
        End If
        If MiVersion = "7.278" Then
            Version_278_279()
        End If
        If MiVersion = "7.279" Then
            Version_279_280()
        End If
        If MiVersion = "7.280" Then
            Version_280_281()
        End If
        If MiVersion = "7.281" Then
            Version_281_282()
        End If
        If MiVersion = "7.282" Then
            Version_282_283()
        End If
        If MiVersion = "7.283" Then
            Version_283_284()
        End If
        If MiVersion = "7.284" Then
            Version_284_285()
        End If
        If MiVersion = "7.285" Then
            Version_285_286()
        End If
        If MiVersion = "7.286" Then
            Version_286_287()
        End If
        If MiVersion = "7.287" Then
            Version_287_288()
        End If
        If MiVersion = "7.288" Then
            Version_288_289()
        End If
        If MiVersion = "7.289" Then
            Version_289_290()
        End If
        If MiVersion = "7.290" Then
            Version_290_291()
        End If
        If MiVersion = "7.291" Then
            Version_291_292()
        End If
        If MiVersion = "7.292" Then
            Version_292_293()
        End If
        If MiVersion = "7.293" Then
            Version_293_294()
        End If
        If MiVersion = "7.294" Then
            Version_294_295()
        End If
        If MiVersion = "7.295" Then
            Version_295_296()
        End If
        If MiVersion = "7.296" Then
            Version_296_297()
        End If
        If MiVersion = "7.297" Then
            Version_297_298()
        End If
        If MiVersion = "7.298" Then
            Version_298_299()
        End If
        If MiVersion = "7.299" Then
            Version_299_300()
        End If
        If MiVersion = "7.300" Then
            Version_300_301()
        End If
        If MiVersion = "7.301" Then
            Version_301_302()
        End If
        If MiVersion = "7.302" Then
            Version_302_303()
        End If
        If MiVersion = "7.303" Then
            Version_303_304()
        End If
        If MiVersion = "7.304" Then
            Version_304_305()
        End If
        If MiVersion = "7.305" Then
            Version_305_306()
        End If
        If MiVersion = "7.306" Then
            Version_306_307()
        End If
        If MiVersion = "7.307" Then
            Version_307_308()
        End If
        If MiVersion = "7.308" Then
            Version_308_309()
        End If
        If MiVersion = "7.309" Then
            Version_309_310()
        End If
        ' If every step moves MiVersion on by exactly one, a call runs one step per block from its
        ' starting string to the end. Starting here, that is 690 blocks for "7.310" to "7.999"
        ' plus 165 blocks for "7.1000" to "7.1164", which makes 855 steps in one call. All of them
        ' run before Comprobando_Version is cleared and before any notice can be shown.
        If MiVersion = "7.310" Then
            Version_310_311()
        End If
        If MiVersion = "7.311" Then
            Version_311_312()
        End If
        If MiVersion = "7.312" Then
            Version_312_313()
        End If
        If MiVersion = "7.313" Then
            Version_313_314()
        End If
        If MiVersion = "7.314" Then
            Version_314_315()
        End If
        If MiVersion = "7.315" Then
            Version_315_316()
        End If
        If MiVersion = "7.316" Then
            Version_316_317()
        End If
        If MiVersion = "7.317" Then
            Version_317_318()
        End If
        If MiVersion = "7.318" Then
            Version_318_319()
        End If
        If MiVersion = "7.319" Then
            Version_319_320()
        End If
        If MiVersion = "7.320" Then
            Version_320_321()
        End If
        If MiVersion = "7.321" Then
            Version_321_322()
        End If
        If MiVersion = "7.322" Then
            Version_322_323()
        End If
        If MiVersion = "7.323" Then
            Version_323_324()
        End If
        If MiVersion = "7.324" Then
            Version_324_325()
        End If
        If MiVersion = "7.325" Then
            Version_325_326()
        End If
        If MiVersion = "7.326" Then
            Version_326_327()
        End If
        If MiVersion = "7.327" Then
            Version_327_328()
        End If
        If MiVersion = "7.328" Then
            Version_328_329()
        End If
        If MiVersion = "7.329" Then
            Version_329_330()
        End If
        If MiVersion = "7.330" Then
            Version_330_331()
        End If
        If MiVersion = "7.331" Then
            Version_331_332()
        End If
        If MiVersion = "7.332" Then
            Version_332_333()
        End If
        If MiVersion = "7.333" Then
            Version_333_334()
        End If
        If MiVersion = "7.334" Then
            Version_334_335()
        End If
        If MiVersion = "7.335" Then
            Version_335_336()
        End If
        If MiVersion = "7.336" Then
            Version_336_337()
        End If
        If MiVersion = "7.337" Then
            Version_337_338()
        End If
        If MiVersion = "7.338" Then
            Version_338_339()
        End If
        If MiVersion = "7.339" Then
            Version_339_340()
        End If
        If MiVersion = "7.340" Then
            Version_340_341()
        End If
        If MiVersion = "7.341" Then
            Version_341_342()
        End If
        If MiVersion = "7.342" Then
            Version_342_343()
        End If
        If MiVersion = "7.343" Then
            Version_343_344()
        End If
        If MiVersion = "7.344" Then
            Version_344_345()
        End If
        If MiVersion = "7.345" Then
            Version_345_346()
        End If
        If MiVersion = "7.346" Then
            Version_346_347()
        End If
        If MiVersion = "7.347" Then
            Version_347_348()
        End If
        If MiVersion = "7.348" Then
            Version_348_349()
        End If
        If MiVersion = "7.349" Then
            Version_349_350()
        End If
        If MiVersion = "7.350" Then
            Version_350_351()
        End If
        If MiVersion = "7.351" Then
            Version_351_352()
        End If
        If MiVersion = "7.352" Then
            Version_352_353()
        End If
        If MiVersion = "7.353" Then
            Version_353_354()
        End If
        If MiVersion = "7.354" Then
            Version_354_355()
        End If
        If MiVersion = "7.355" Then
            Version_355_356()
        End If
        If MiVersion = "7.356" Then
            Version_356_357()
        End If
        If MiVersion = "7.357" Then
            Version_357_358()
        End If
        If MiVersion = "7.358" Then
            Version_358_359()
        End If
        If MiVersion = "7.359" Then
            Version_359_360()
        End If
        If MiVersion = "7.360" Then
            Version_360_361()
        End If
        If MiVersion = "7.361" Then
            Version_361_362()
        End If
        If MiVersion = "7.362" Then
            Version_362_363()
        End If
        If MiVersion = "7.363" Then
            Version_363_364()
        End If
        If MiVersion = "7.364" Then
            Version_364_365()
        End If
        If MiVersion = "7.365" Then
            Version_365_366()
        End If
        If MiVersion = "7.366" Then
            Version_366_367()
        End If
        If MiVersion = "7.367" Then
            Version_367_368()
        End If
        If MiVersion = "7.368" Then
            Version_368_369()
        End If
        If MiVersion = "7.369" Then
            Version_369_370()
        End If
        If MiVersion = "7.370" Then
            Version_370_371()
        End If
        If MiVersion = "7.371" Then
            Version_371_372()
        End If
        If MiVersion = "7.372" Then
            Version_372_373()
        End If
        If MiVersion = "7.373" Then
            Version_373_374()
        End If
        If MiVersion = "7.374" Then
            Version_374_375()
        End If
        If MiVersion = "7.375" Then
            Version_375_376()
        End If
        If MiVersion = "7.376" Then
            Version_376_377()
        End If
        If MiVersion = "7.377" Then
            Version_377_378()
        End If
        If MiVersion = "7.378" Then
            Version_378_379()
        End If
        If MiVersion = "7.379" Then
            Version_379_380()
        End If
        ' Skipping forward passes versions over for good, not only for this call. Suppose
        ' Version_379_380 stored "7.382". The tests for "7.380" and "7.381" would be false, and
        ' Version_382_383 would run next. Version_380_381 and Version_381_382 would not run in
        ' this call. A later call that starts from "7.382" or beyond never reaches them either,
        ' because their strings lie behind its start.
        If MiVersion = "7.380" Then
            Version_380_381()
        End If
        If MiVersion = "7.381" Then
            Version_381_382()
        End If
        If MiVersion = "7.382" Then
            Version_382_383()
        End If
        If MiVersion = "7.383" Then
            Version_383_384()
        End If
        If MiVersion = "7.384" Then
            Version_384_385()
        End If
        If MiVersion = "7.385" Then
            Version_385_386()
        End If
        If MiVersion = "7.386" Then
            Version_386_387()
        End If
        If MiVersion = "7.387" Then
            Version_387_388()
        End If
        If MiVersion = "7.388" Then
            Version_388_389()
        End If
        If MiVersion = "7.389" Then
            Version_389_390()
        End If
        If MiVersion = "7.390" Then
            Version_390_391()
        End If
        If MiVersion = "7.391" Then
            Version_391_392()
        End If
        If MiVersion = "7.392" Then
            Version_392_393()
        End If
        If MiVersion = "7.393" Then
            Version_393_394()
        End If
        If MiVersion = "7.394" Then
            Version_394_395()
        End If
        If MiVersion = "7.395" Then
            Version_395_396()
        End If
        If MiVersion = "7.396" Then
            Version_396_397()
        End If
        If MiVersion = "7.397" Then
            Version_397_398()
        End If
        If MiVersion = "7.398" Then
            Version_398_399()
        End If
        If MiVersion = "7.399" Then
            Version_399_400()
        End If
        ' Each block calls a parameterless Sub by name, so the list is checked when the project is
        ' built. Removing or renaming a step method stops the build instead of quietly skipping
        ' that version. The reverse is not caught: a step method that no block calls, such as one
        ' added without its If, never runs from here, whatever its name.
        If MiVersion = "7.400" Then
            Version_400_401()
        End If
        If MiVersion = "7.401" Then
            Version_401_402()
        End If
        If MiVersion = "7.402" Then
            Version_402_403()
        End If
        If MiVersion = "7.403" Then
            Version_403_404()
        End If
        If MiVersion = "7.404" Then
            Version_404_405()
        End If
        If MiVersion = "7.405" Then
            Version_405_406()
        End If
        If MiVersion = "7.406" Then
            Version_406_407()
        End If
        If MiVersion = "7.407" Then
            Version_407_408()
        End If
        If MiVersion = "7.408" Then
            Version_408_409()
        End If
        If MiVersion = "7.409" Then
            Version_409_410()
        End If
        If MiVersion = "7.410" Then
            Version_410_411()
        End If
        If MiVersion = "7.411" Then
            Version_411_412()
        End If
        If MiVersion = "7.412" Then
            Version_412_413()
        End If
        If MiVersion = "7.413" Then
            Version_413_414()
        End If
        If MiVersion = "7.414" Then
            Version_414_415()
        End If
        If MiVersion = "7.415" Then
            Version_415_416()
        End If
        If MiVersion = "7.416" Then
            Version_416_417()
        End If
        If MiVersion = "7.417" Then
            Version_417_418()
        End If
        If MiVersion = "7.418" Then
            Version_418_419()
        End If
        If MiVersion = "7.419" Then
            Version_419_420()
        End If
        If MiVersion = "7.420" Then
            Version_420_421()
        End If
        If MiVersion = "7.421" Then
            Version_421_422()
        End If
        If MiVersion = "7.422" Then
            Version_422_423()
        End If
        If MiVersion = "7.423" Then
            Version_423_424()
        End If
        If MiVersion = "7.424" Then
            Version_424_425()
        End If
        If MiVersion = "7.425" Then
            Version_425_426()
        End If
        If MiVersion = "7.426" Then
            Version_426_427()
        End If
        If MiVersion = "7.427" Then
            Version_427_428()
        End If
        If MiVersion = "7.428" Then
            Version_428_429()
        End If
        If MiVersion = "7.429" Then
            Version_429_430()
        End If
        If MiVersion = "7.430" Then
            Version_430_431()
        End If
        If MiVersion = "7.431" Then
            Version_431_432()
        End If
        If MiVersion = "7.432" Then
            Version_432_433()
        End If
        If MiVersion = "7.433" Then
            Version_433_434()
        End If
        If MiVersion = "7.434" Then
            Version_434_435()
        End If
        If MiVersion = "7.435" Then
            Version_435_436()
        End If
        If MiVersion = "7.436" Then
            Version_436_437()
        End If
        If MiVersion = "7.437" Then
            Version_437_438()
        End If
        If MiVersion = "7.438" Then
            Version_438_439()
        End If
        If MiVersion = "7.439" Then
            Version_439_440()
        End If
        If MiVersion = "7.440" Then
            Version_440_441()
        End If
        If MiVersion = "7.441" Then
            Version_441_442()
        End If
        If MiVersion = "7.442" Then
            Version_442_443()
        End If
        If MiVersion = "7.443" Then
            Version_443_444()
        End If
        If MiVersion = "7.444" Then
            Version_444_445()
        End If
        ' The naming leaves no room between neighbours: in this scheme, the only strings after
        ' "7.444" are the integers that follow it. A string such as "7.4445", placed between two
        ' blocks, would be the same text the series reaches at version 4445. Because of that, an
        ' added step fits only at the end of the list, under the next free integer.
        If MiVersion = "7.445" Then
            Version_445_446()
        End If
        If MiVersion = "7.446" Then
            Version_446_447()
        End If
        If MiVersion = "7.447" Then
            Version_447_448()
        End If
        If MiVersion = "7.448" Then
            Version_448_449()
        End If
        If MiVersion = "7.449" Then
            Version_449_450()
        End If
        If MiVersion = "7.450" Then
            Version_450_451()
        End If
        If MiVersion = "7.451" Then
            Version_451_452()
        End If
        If MiVersion = "7.452" Then
            Version_452_453()
        End If
        If MiVersion = "7.453" Then
            Version_453_454()
        End If
        If MiVersion = "7.454" Then
            Version_454_455()
        End If
        If MiVersion = "7.455" Then
            Version_455_456()
        End If
        If MiVersion = "7.456" Then
            Version_456_457()
        End If
        If MiVersion = "7.457" Then
            Version_457_458()
        End If
        If MiVersion = "7.458" Then
            Version_458_459()
        End If
        If MiVersion = "7.459" Then
            Version_459_460()
        End If
        If MiVersion = "7.460" Then
            Version_460_461()
        End If
        If MiVersion = "7.461" Then
            Version_461_462()
        End If
        If MiVersion = "7.462" Then
            Version_462_463()
        End If
        If MiVersion = "7.463" Then
            Version_463_464()
        End If
        If MiVersion = "7.464" Then
            Version_464_465()
        End If
        If MiVersion = "7.465" Then
            Version_465_466()
        End If
        If MiVersion = "7.466" Then
            Version_466_467()
        End If
        If MiVersion = "7.467" Then
            Version_467_468()
        End If
        If MiVersion = "7.468" Then
            Version_468_469()
        End If
        If MiVersion = "7.469" Then
            Version_469_470()
        End If
        If MiVersion = "7.470" Then
            Version_470_471()
        End If
        If MiVersion = "7.471" Then
            Version_471_472()
        End If
        If MiVersion = "7.472" Then
            Version_472_473()
        End If
        If MiVersion = "7.473" Then
            Version_473_474()
        End If
        If MiVersion = "7.474" Then
            Version_474_475()
        End If
        If MiVersion = "7.475" Then
            Version_475_476()
        End If
        If MiVersion = "7.476" Then
            Version_476_477()
        End If
        ' Nothing in the chain reports progress. The only log line is written before Open_Version,
        ' and no message appears until every block has been tested. A long run of steps gives no
        ' sign from this method of how far it has got. To see where a run ended, compare the
        ' stored version afterwards with the value logged at the start.
        If MiVersion = "7.477" Then
            Version_477_478()
        End If
        If MiVersion = "7.478" Then
            Version_478_479()
        End If
        If MiVersion = "7.479" Then
            Version_479_480()
        End If
        If MiVersion = "7.480" Then
            Version_480_481()
        End If
        If MiVersion = "7.481" Then
            Version_481_482()
        End If
        If MiVersion = "7.482" Then
            Version_482_483()
        End If
        If MiVersion = "7.483" Then
            Version_483_484()
        End If
        If MiVersion = "7.484" Then
            Version_484_485()
        End If
        If MiVersion = "7.485" Then
            Version_485_486()
        End If
        If MiVersion = "7.486" Then
            Version_486_487()
        End If
        If MiVersion = "7.487" Then
            Version_487_488()
        End If
        If MiVersion = "7.488" Then
            Version_488_489()
        End If
        If MiVersion = "7.489" Then
            Version_489_490()
        End If
        If MiVersion = "7.490" Then
            Version_490_491()
        End If
        If MiVersion = "7.491" Then
            Version_491_492()
        End If
        If MiVersion = "7.492" Then
            Version_492_493()
        End If
        If MiVersion = "7.493" Then
            Version_493_494()
        End If
        If MiVersion = "7.494" Then
            Version_494_495()
        End If
        If MiVersion = "7.495" Then
            Version_495_496()
        End If
        If MiVersion = "7.496" Then
            Version_496_497()
        End If
        If MiVersion = "7.497" Then
            Version_497_498()
        End If
        If MiVersion = "7.498" Then
            Version_498_499()
        End If
        If MiVersion = "7.499" Then
            Version_499_500()
        End If
        If MiVersion = "7.500" Then
            Version_500_501()
        End If
        If MiVersion = "7.501" Then
            Version_501_502()
        End If
        If MiVersion = "7.502" Then
            Version_502_503()
        End If
        If MiVersion = "7.503" Then
            Version_503_504()
        End If
        If MiVersion = "7.504" Then
            Version_504_505()
        End If
        If MiVersion = "7.505" Then
            Version_505_506()
        End If
        If MiVersion = "7.506" Then
            Version_506_507()
        End If
        If MiVersion = "7.507" Then
            Version_507_508()
        End If
        If MiVersion = "7.508" Then
            Version_508_509()
        End If
        If MiVersion = "7.509" Then
            Version_509_510()
        End If
        ' A second call to Check_Version goes through Open_Version again and starts a fresh pass
        ' from the top. It resumes from whatever version Open_Version reports then, not from the
        ' point where the previous pass stopped. If that value lies beyond the last block, the
        ' second pass runs no step. It then only writes the log line, raises and lowers
        ' Comprobando_Version and tests the notice flags.
        If MiVersion = "7.510" Then
            Version_510_511()
        End If
        If MiVersion = "7.511" Then
            Version_511_512()
        End If
        If MiVersion = "7.512" Then
            Version_512_513()
        End If
        If MiVersion = "7.513" Then
            Version_513_514()
        End If
        If MiVersion = "7.514" Then
            Version_514_515()
        End If
        If MiVersion = "7.515" Then
            Version_515_516()
        End If
        If MiVersion = "7.516" Then
            Version_516_517()
        End If
        If MiVersion = "7.517" Then
            Version_517_518()
        End If
        If MiVersion = "7.518" Then
            Version_518_519()
        End If
        If MiVersion = "7.519" Then
            Version_519_520()
        End If
        If MiVersion = "7.520" Then
            Version_520_521()
        End If
        If MiVersion = "7.521" Then
            Version_521_522()
        End If
        If MiVersion = "7.522" Then
            Version_522_523()
        End If
        If MiVersion = "7.523" Then
            Version_523_524()
        End If
        If MiVersion = "7.524" Then
            Version_524_525()
        End If
        If MiVersion = "7.525" Then
            Version_525_526()
        End If
        If MiVersion = "7.526" Then
            Version_526_527()
        End If
        If MiVersion = "7.527" Then
            Version_527_528()
        End If
        If MiVersion = "7.528" Then
            Version_528_529()
        End If
        If MiVersion = "7.529" Then
            Version_529_530()
        End If
        If MiVersion = "7.530" Then
            Version_530_531()
        End If
        If MiVersion = "7.531" Then
            Version_531_532()
        End If
        If MiVersion = "7.532" Then
            Version_532_533()
        End If
        If MiVersion = "7.533" Then
            Version_533_534()
        End If
        If MiVersion = "7.534" Then
            Version_534_535()
        End If
        If MiVersion = "7.535" Then
            Version_535_536()
        End If
        If MiVersion = "7.536" Then
            Version_536_537()
        End If
        If MiVersion = "7.537" Then
            Version_537_538()
        End If
        If MiVersion = "7.538" Then
            Version_538_539()
        End If
        If MiVersion = "7.539" Then
            Version_539_540()
        End If
        If MiVersion = "7.540" Then
            Version_540_541()
        End If
        If MiVersion = "7.541" Then
            Version_541_542()
        End If
        If MiVersion = "7.542" Then
            Version_542_543()
        End If
        If MiVersion = "7.543" Then
            Version_543_544()
        End If
        If MiVersion = "7.544" Then
            Version_544_545()
        End If
        If MiVersion = "7.545" Then
            Version_545_546()
        End If
        If MiVersion = "7.546" Then
            Version_546_547()
        End If
        If MiVersion = "7.547" Then
            Version_547_548()
        End If
        If MiVersion = "7.548" Then
            Version_548_549()
        End If
        If MiVersion = "7.549" Then
            Version_549_550()
        End If
        If MiVersion = "7.550" Then
            Version_550_551()
        End If
        If MiVersion = "7.551" Then
            Version_551_552()
        End If
        If MiVersion = "7.552" Then
            Version_552_553()
        End If
        If MiVersion = "7.553" Then
            Version_553_554()
        End If
        If MiVersion = "7.554" Then
            Version_554_555()
        End If
        If MiVersion = "7.555" Then
            Version_555_556()
        End If
        If MiVersion = "7.556" Then
            Version_556_557()
        End If
        If MiVersion = "7.557" Then
            Version_557_558()
        End If
        If MiVersion = "7.558" Then
            Version_558_559()
        End If
        If MiVersion = "7.559" Then
            Version_559_560()
        End If
        If MiVersion = "7.560" Then
            Version_560_561()
        End If
        If MiVersion = "7.561" Then
            Version_561_562()
        End If
        If MiVersion = "7.562" Then
            Version_562_563()
        End If
        If MiVersion = "7.563" Then
            Version_563_564()
        End If
        If MiVersion = "7.564" Then
            Version_564_565()
        End If
        If MiVersion = "7.565" Then
            Version_565_566()
        End If
        If MiVersion = "7.566" Then
            Version_566_567()
        End If
        If MiVersion = "7.567" Then
            Version_567_568()
        End If
        If MiVersion = "7.568" Then
            Version_568_569()
        End If
        If MiVersion = "7.569" Then
            Version_569_570()
        End If
        If MiVersion = "7.570" Then
            Version_570_571()
        End If
        If MiVersion = "7.571" Then
            Version_571_572()
        End If
        If MiVersion = "7.572" Then
            Version_572_573()
        End If
        If MiVersion = "7.573" Then
            Version_573_574()
        End If
        If MiVersion = "7.574" Then
            Version_574_575()
        End If
        If MiVersion = "7.575" Then
            Version_575_576()
        End If
        If MiVersion = "7.576" Then
            Version_576_577()
        End If
        If MiVersion = "7.577" Then
            Version_577_578()
        End If
        If MiVersion = "7.578" Then
            Version_578_579()
        End If
        If MiVersion = "7.579" Then
            Version_579_580()
        End If
        If MiVersion = "7.580" Then
            Version_580_581()
        End If
        If MiVersion = "7.581" Then
            Version_581_582()
        End If
        If MiVersion = "7.582" Then
            Version_582_583()
        End If
        If MiVersion = "7.583" Then
            Version_583_584()
        End If
        If MiVersion = "7.584" Then
            Version_584_585()
        End If
        If MiVersion = "7.585" Then
            Version_585_586()
        End If
        If MiVersion = "7.586" Then
            Version_586_587()
        End If
        If MiVersion = "7.587" Then
            Version_587_588()
        End If
        If MiVersion = "7.588" Then
            Version_588_589()
        End If
        If MiVersion = "7.589" Then
            Version_589_590()
        End If
        If MiVersion = "7.590" Then
            Version_590_591()
        End If
        If MiVersion = "7.591" Then
            Version_591_592()
        End If
        If MiVersion = "7.592" Then
            Version_592_593()
        End If
        If MiVersion = "7.593" Then
            Version_593_594()
        End If
        If MiVersion = "7.594" Then
            Version_594_595()
        End If
        If MiVersion = "7.595" Then
            Version_595_596()
        End If
        If MiVersion = "7.596" Then
            Version_596_597()
        End If
        If MiVersion = "7.597" Then
            Version_597_598()
        End If
        If MiVersion = "7.598" Then
            Version_598_599()
        End If
        If MiVersion = "7.599" Then
            Version_599_600()
        End If
        ' With one-by-one steps, a start at "7.600" runs 400 three-digit steps, "7.600" to
        ' "7.999", plus the 165 four-digit ones: 565 in all. A start at "7.1100" runs 65. The work
        ' a call does is set entirely by how far behind the stored version is. This method neither
        ' limits that work nor spreads it over several calls.
        If MiVersion = "7.600" Then
            Version_600_601()
        End If
        If MiVersion = "7.601" Then
            Version_601_602()
        End If
        If MiVersion = "7.602" Then
            Version_602_603()
        End If
        If MiVersion = "7.603" Then
            Version_603_604()
        End If
        If MiVersion = "7.604" Then
            Version_604_605()
        End If
        If MiVersion = "7.605" Then
            Version_605_606()
        End If
        If MiVersion = "7.606" Then
            Version_606_607()
        End If
        If MiVersion = "7.607" Then
            Version_607_608()
        End If
        If MiVersion = "7.608" Then
            Version_608_609()
        End If
        If MiVersion = "7.609" Then
            Version_609_610()
        End If
        If MiVersion = "7.610" Then
            Version_610_611()
        End If
        If MiVersion = "7.611" Then
            Version_611_612()
        End If
        If MiVersion = "7.612" Then
            Version_612_613()
        End If
        If MiVersion = "7.613" Then
            Version_613_614()
        End If
        If MiVersion = "7.614" Then
            Version_614_615()
        End If
        If MiVersion = "7.615" Then
            Version_615_616()
        End If
        If MiVersion = "7.616" Then
            Version_616_617()
        End If
        If MiVersion = "7.617" Then
            Version_617_618()
        End If
        If MiVersion = "7.618" Then
            Version_618_619()
        End If
        If MiVersion = "7.619" Then
            Version_619_620()
        End If
        If MiVersion = "7.620" Then
            Version_620_621()
        End If
        If MiVersion = "7.621" Then
            Version_621_622()
        End If
        If MiVersion = "7.622" Then
            Version_622_623()
        End If
        If MiVersion = "7.623" Then
            Version_623_624()
        End If
        If MiVersion = "7.624" Then
            Version_624_625()
        End If
        If MiVersion = "7.625" Then
            Version_625_626()
        End If
        If MiVersion = "7.626" Then
            Version_626_627()
        End If
        If MiVersion = "7.627" Then
            Version_627_628()
        End If
        If MiVersion = "7.628" Then
            Version_628_629()
        End If
        If MiVersion = "7.629" Then
            Version_629_630()
        End If
        If MiVersion = "7.630" Then
            Version_630_631()
        End If
        If MiVersion = "7.631" Then
            Version_631_632()
        End If
        If MiVersion = "7.632" Then
            Version_632_633()
        End If
        If MiVersion = "7.633" Then
            Version_633_634()
        End If
        If MiVersion = "7.634" Then
            Version_634_635()
        End If
        If MiVersion = "7.635" Then
            Version_635_636()
        End If
        If MiVersion = "7.636" Then
            Version_636_637()
        End If
        If MiVersion = "7.637" Then
            Version_637_638()
        End If
        If MiVersion = "7.638" Then
            Version_638_639()
        End If
        If MiVersion = "7.639" Then
            Version_639_640()
        End If
        If MiVersion = "7.640" Then
            Version_640_641()
        End If
        If MiVersion = "7.641" Then
            Version_641_642()
        End If
        If MiVersion = "7.642" Then
            Version_642_643()
        End If
        If MiVersion = "7.643" Then
            Version_643_644()
        End If
        ' A string with no block stalls the chain only if some step actually writes it. A false
        ' test does not stop the list, because the next If is still evaluated. A gap in the
        ' sequence therefore changes nothing until a step lands on it. From then on, every
        ' remaining test is false, and the call ends with the version parked on the unmatched
        ' string.
        If MiVersion = "7.644" Then
            Version_644_645()
        End If
        If MiVersion = "7.645" Then
            Version_645_646()
        End If
        If MiVersion = "7.646" Then
            Version_646_647()
        End If
        If MiVersion = "7.647" Then
            Version_647_648()
        End If
        If MiVersion = "7.648" Then
            Version_648_649()
        End If
        If MiVersion = "7.649" Then
            Version_649_650()
        End If
        If MiVersion = "7.650" Then
            Version_650_651()
        End If
        If MiVersion = "7.651" Then
            Version_651_652()
        End If
        If MiVersion = "7.652" Then
            Version_652_653()
        End If
        If MiVersion = "7.653" Then
            Version_653_654()
        End If
        If MiVersion = "7.654" Then
            Version_654_655()
        End If
        If MiVersion = "7.655" Then
            Version_655_656()
        End If
        If MiVersion = "7.656" Then
            Version_656_657()
        End If
        If MiVersion = "7.657" Then
            Version_657_658()
        End If
        If MiVersion = "7.658" Then
            Version_658_659()
        End If
        If MiVersion = "7.659" Then
            Version_659_660()
        End If
        If MiVersion = "7.660" Then
            Version_660_661()
        End If
        If MiVersion = "7.661" Then
            Version_661_662()
        End If
        If MiVersion = "7.662" Then
            Version_662_663()
        End If
        If MiVersion = "7.663" Then
            Version_663_664()
        End If
        If MiVersion = "7.664" Then
            Version_664_665()
        End If
        If MiVersion = "7.665" Then
            Version_665_666()
        End If
        If MiVersion = "7.666" Then
            Version_666_667()
        End If
        If MiVersion = "7.667" Then
            Version_667_668()
        End If
        If MiVersion = "7.668" Then
            Version_668_669()
        End If
        If MiVersion = "7.669" Then
            Version_669_670()
        End If
        If MiVersion = "7.670" Then
            Version_670_671()
        End If
        If MiVersion = "7.671" Then
            Version_671_672()
        End If
        If MiVersion = "7.672" Then
            Version_672_673()
        End If
        If MiVersion = "7.673" Then
            Version_673_674()
        End If
        If MiVersion = "7.674" Then
            Version_674_675()
        End If
        If MiVersion = "7.675" Then
            Version_675_676()
        End If
        If MiVersion = "7.676" Then
            Version_676_677()
        End If
        If MiVersion = "7.677" Then
            Version_677_678()
        End If
        If MiVersion = "7.678" Then
            Version_678_679()
        End If
        If MiVersion = "7.679" Then
            Version_679_680()
        End If
        If MiVersion = "7.680" Then
            Version_680_681()
        End If
        If MiVersion = "7.681" Then
            Version_681_682()
        End If
        If MiVersion = "7.682" Then
            Version_682_683()
        End If
        If MiVersion = "7.683" Then
            Version_683_684()
        End If
        If MiVersion = "7.684" Then
            Version_684_685()
        End If
        If MiVersion = "7.685" Then
            Version_685_686()
        End If
        If MiVersion = "7.686" Then
            Version_686_687()
        End If
        If MiVersion = "7.687" Then
            Version_687_688()
        End If
        If MiVersion = "7.688" Then
            Version_688_689()
        End If
        If MiVersion = "7.689" Then
            Version_689_690()
        End If
        If MiVersion = "7.690" Then
            Version_690_691()
        End If
        If MiVersion = "7.691" Then
            Version_691_692()
        End If
        If MiVersion = "7.692" Then
            Version_692_693()
        End If
        If MiVersion = "7.693" Then
            Version_693_694()
        End If
        If MiVersion = "7.694" Then
            Version_694_695()
        End If
        If MiVersion = "7.695" Then
            Version_695_696()
        End If
        If MiVersion = "7.696" Then
            Version_696_697()
        End If
        If MiVersion = "7.697" Then
            Version_697_698()
        End If
        If MiVersion = "7.698" Then
            Version_698_699()
        End If
        If MiVersion = "7.699" Then
            Version_699_700()
        End If
        If MiVersion = "7.700" Then
            Version_700_701()
        End If
        If MiVersion = "7.701" Then
            Version_701_702()
        End If
        If MiVersion = "7.702" Then
            Version_702_703()
        End If
        If MiVersion = "7.703" Then
            Version_703_704()
        End If
        If MiVersion = "7.704" Then
            Version_704_705()
        End If
        If MiVersion = "7.705" Then
            Version_705_706()
        End If
        If MiVersion = "7.706" Then
            Version_706_707()
        End If
        If MiVersion = "7.707" Then
            Version_707_708()
        End If
        If MiVersion = "7.708" Then
            Version_708_709()
        End If
        If MiVersion = "7.709" Then
            Version_709_710()
        End If
        If MiVersion = "7.710" Then
            Version_710_711()
        End If
        If MiVersion = "7.711" Then
            Version_711_712()
        End If
        If MiVersion = "7.712" Then
            Version_712_713()
        End If
        If MiVersion = "7.713" Then
            Version_713_714()
        End If
        If MiVersion = "7.714" Then
            Version_714_715()
        End If
        If MiVersion = "7.715" Then
            Version_715_716()
        End If
        If MiVersion = "7.716" Then
            Version_716_717()
        End If
        If MiVersion = "7.717" Then
            Version_717_718()
        End If
        If MiVersion = "7.718" Then
            Version_718_719()
        End If
        If MiVersion = "7.719" Then
            Version_719_720()
        End If
        If MiVersion = "7.720" Then
            Version_720_721()
        End If
        If MiVersion = "7.721" Then
            Version_721_722()
        End If
        If MiVersion = "7.722" Then
            Version_722_723()
        End If
        If MiVersion = "7.723" Then
            Version_723_724()
        End If
        If MiVersion = "7.724" Then
            Version_724_725()
        End If
        If MiVersion = "7.725" Then
            Version_725_726()
        End If
        If MiVersion = "7.726" Then
            Version_726_727()
        End If
        If MiVersion = "7.727" Then
            Version_727_728()
        End If
        If MiVersion = "7.728" Then
            Version_728_729()
        End If
        If MiVersion = "7.729" Then
            Version_729_730()
        End If
        If MiVersion = "7.730" Then
            Version_730_731()
        End If
        If MiVersion = "7.731" Then
            Version_731_732()
        End If
        If MiVersion = "7.732" Then
            Version_732_733()
        End If
        If MiVersion = "7.733" Then
            Version_733_734()
        End If
        If MiVersion = "7.734" Then
            Version_734_735()
        End If
        If MiVersion = "7.735" Then
            Version_735_736()
        End If
        If MiVersion = "7.736" Then
            Version_736_737()
        End If
        If MiVersion = "7.737" Then
            Version_737_738()
        End If
        If MiVersion = "7.738" Then
            Version_738_739()
        End If
        If MiVersion = "7.739" Then
            Version_739_740()
        End If
        If MiVersion = "7.740" Then
            Version_740_741()
        End If
        If MiVersion = "7.741" Then
            Version_741_742()
        End If
        If MiVersion = "7.742" Then
            Version_742_743()
        End If
        ' This method stores no target version. The chain stops when no later block matches. So
        ' the newest version this build can bring data to is whatever the last block's step
        ' writes, not a constant compared here. Appending one block moves that limit forward by
        ' one, with no other change to this method.
        If MiVersion = "7.743" Then
            Version_743_744()
        End If
        If MiVersion = "7.744" Then
            Version_744_745()
        End If
        If MiVersion = "7.745" Then
            Version_745_746()
        End If
        If MiVersion = "7.746" Then
            Version_746_747()
        End If
        If MiVersion = "7.747" Then
            Version_747_748()
        End If
        If MiVersion = "7.748" Then
            Version_748_749()
        End If
        If MiVersion = "7.749" Then
            Version_749_750()
        End If
        If MiVersion = "7.750" Then
            Version_750_751()
        End If
        If MiVersion = "7.751" Then
            Version_751_752()
        End If
        If MiVersion = "7.752" Then
            Version_752_753()
        End If
        If MiVersion = "7.753" Then
            Version_753_754()
        End If
        If MiVersion = "7.754" Then
            Version_754_755()
        End If
        If MiVersion = "7.755" Then
            Version_755_756()
        End If
        If MiVersion = "7.756" Then
            Version_756_757()
        End If
        If MiVersion = "7.757" Then
            Version_757_758()
        End If
        If MiVersion = "7.758" Then
            Version_758_759()
        End If
        If MiVersion = "7.759" Then
            Version_759_760()
        End If
        If MiVersion = "7.760" Then
            Version_760_761()
        End If
        If MiVersion = "7.761" Then
            Version_761_762()
        End If
        If MiVersion = "7.762" Then
            Version_762_763()
        End If
        If MiVersion = "7.763" Then
            Version_763_764()
        End If
        If MiVersion = "7.764" Then
            Version_764_765()
        End If
        If MiVersion = "7.765" Then
            Version_765_766()
        End If
        If MiVersion = "7.766" Then
            Version_766_767()
        End If
        If MiVersion = "7.767" Then
            Version_767_768()
        End If
        If MiVersion = "7.768" Then
            Version_768_769()
        End If
        If MiVersion = "7.769" Then
            Version_769_770()
        End If
        If MiVersion = "7.770" Then
            Version_770_771()
        End If
        If MiVersion = "7.771" Then
            Version_771_772()
        End If
        If MiVersion = "7.772" Then
            Version_772_773()
        End If
        If MiVersion = "7.773" Then
            Version_773_774()
        End If
        If MiVersion = "7.774" Then
            Version_774_775()
        End If
        If MiVersion = "7.775" Then
            Version_775_776()
        End If
        If MiVersion = "7.776" Then
            Version_776_777()
        End If
        If MiVersion = "7.777" Then
            Version_777_778()
        End If
        If MiVersion = "7.778" Then
            Version_778_779()
        End If
        If MiVersion = "7.779" Then
            Version_779_780()
        End If
        If MiVersion = "7.780" Then
            Version_780_781()
        End If
        If MiVersion = "7.781" Then
            Version_781_782()
        End If
        If MiVersion = "7.782" Then
            Version_782_783()
        End If
        If MiVersion = "7.783" Then
            Version_783_784()
        End If
        If MiVersion = "7.784" Then
            Version_784_785()
        End If
        If MiVersion = "7.785" Then
            Version_785_786()
        End If
        If MiVersion = "7.786" Then
            Version_786_787()
        End If
        If MiVersion = "7.787" Then
            Version_787_788()
        End If
        If MiVersion = "7.788" Then
            Version_788_789()
        End If
        If MiVersion = "7.789" Then
            Version_789_790()
        End If
        If MiVersion = "7.790" Then
            Version_790_791()
        End If
        If MiVersion = "7.791" Then
            Version_791_792()
        End If
        If MiVersion = "7.792" Then
            Version_792_793()
        End If
        If MiVersion = "7.793" Then
            Version_793_794()
        End If
        If MiVersion = "7.794" Then
            Version_794_795()
        End If
        If MiVersion = "7.795" Then
            Version_795_796()
        End If
        If MiVersion = "7.796" Then
            Version_796_797()
        End If
        If MiVersion = "7.797" Then
            Version_797_798()
        End If
        If MiVersion = "7.798" Then
            Version_798_799()
        End If
        If MiVersion = "7.799" Then
            Version_799_800()
        End If
        If MiVersion = "7.800" Then
            Version_800_801()
        End If
        If MiVersion = "7.801" Then
            Version_801_802()
        End If
        If MiVersion = "7.802" Then
            Version_802_803()
        End If
        If MiVersion = "7.803" Then
            Version_803_804()
        End If
        If MiVersion = "7.804" Then
            Version_804_805()
        End If
        If MiVersion = "7.805" Then
            Version_805_806()
        End If
        If MiVersion = "7.806" Then
            Version_806_807()
        End If
        If MiVersion = "7.807" Then
            Version_807_808()
        End If
        If MiVersion = "7.808" Then
            Version_808_809()
        End If
        If MiVersion = "7.809" Then
            Version_809_810()
        End If
        ' If a step called Check_Version again, the inner call would raise the flag, run
        ' Open_Version and a whole pass of its own, then set Comprobando_Version to False while
        ' the outer pass is still going. The outer pass would then continue with the block after
        ' the one that made the call, testing whatever MiVersion the inner pass left. Its own
        ' final assignment would set the flag to False a second time.
        If MiVersion = "7.810" Then
            Version_810_811()
        End If
        If MiVersion = "7.811" Then
            Version_811_812()
        End If
        If MiVersion = "7.812" Then
            Version_812_813()
        End If
        If MiVersion = "7.813" Then
            Version_813_814()
        End If
        If MiVersion = "7.814" Then
            Version_814_815()
        End If
        If MiVersion = "7.815" Then
            Version_815_816()
        End If
        If MiVersion = "7.816" Then
            Version_816_817()
        End If
        If MiVersion = "7.817" Then
            Version_817_818()
        End If
        If MiVersion = "7.818" Then
            Version_818_819()
        End If
        If MiVersion = "7.819" Then
            Version_819_820()
        End If
        If MiVersion = "7.820" Then
            Version_820_821()
        End If
        If MiVersion = "7.821" Then
            Version_821_822()
        End If
        If MiVersion = "7.822" Then
            Version_822_823()
        End If
        If MiVersion = "7.823" Then
            Version_823_824()
        End If
        If MiVersion = "7.824" Then
            Version_824_825()
        End If
        If MiVersion = "7.825" Then
            Version_825_826()
        End If
        If MiVersion = "7.826" Then
            Version_826_827()
        End If
        If MiVersion = "7.827" Then
            Version_827_828()
        End If
        If MiVersion = "7.828" Then
            Version_828_829()
        End If
        If MiVersion = "7.829" Then
            Version_829_830()
        End If
        If MiVersion = "7.830" Then
            Version_830_831()
        End If
        If MiVersion = "7.831" Then
            Version_831_832()
        End If
        If MiVersion = "7.832" Then
            Version_832_833()
        End If
        If MiVersion = "7.833" Then
            Version_833_834()
        End If
        If MiVersion = "7.834" Then
            Version_834_835()
        End If
        If MiVersion = "7.835" Then
            Version_835_836()
        End If
        If MiVersion = "7.836" Then
            Version_836_837()
        End If
        If MiVersion = "7.837" Then
            Version_837_838()
        End If
        If MiVersion = "7.838" Then
            Version_838_839()
        End If
        If MiVersion = "7.839" Then
            Version_839_840()
        End If
        If MiVersion = "7.840" Then
            Version_840_841()
        End If
        If MiVersion = "7.841" Then
            Version_841_842()
        End If
        If MiVersion = "7.842" Then
            Version_842_843()
        End If
        If MiVersion = "7.843" Then
            Version_843_844()
        End If
        If MiVersion = "7.844" Then
            Version_844_845()
        End If
        If MiVersion = "7.845" Then
            Version_845_846()
        End If
        If MiVersion = "7.846" Then
            Version_846_847()
        End If
        If MiVersion = "7.847" Then
            Version_847_848()
        End If
        If MiVersion = "7.848" Then
            Version_848_849()
        End If
        If MiVersion = "7.849" Then
            Version_849_850()
        End If
        If MiVersion = "7.850" Then
            Version_850_851()
        End If
        If MiVersion = "7.851" Then
            Version_851_852()
        End If
        If MiVersion = "7.852" Then
            Version_852_853()
        End If
        If MiVersion = "7.853" Then
            Version_853_854()
        End If
        If MiVersion = "7.854" Then
            Version_854_855()
        End If
        If MiVersion = "7.855" Then
            Version_855_856()
        End If
        If MiVersion = "7.856" Then
            Version_856_857()
        End If
        If MiVersion = "7.857" Then
            Version_857_858()
        End If
        If MiVersion = "7.858" Then
            Version_858_859()
        End If
        If MiVersion = "7.859" Then
            Version_859_860()
        End If
        If MiVersion = "7.860" Then
            Version_860_861()
        End If
        If MiVersion = "7.861" Then
            Version_861_862()
        End If
        If MiVersion = "7.862" Then
            Version_862_863()
        End If
        If MiVersion = "7.863" Then
            Version_863_864()
        End If
        If MiVersion = "7.864" Then
            Version_864_865()
        End If
        If MiVersion = "7.865" Then
            Version_865_866()
        End If
        If MiVersion = "7.866" Then
            Version_866_867()
        End If
        If MiVersion = "7.867" Then
            Version_867_868()
        End If
        If MiVersion = "7.868" Then
            Version_868_869()
        End If
        If MiVersion = "7.869" Then
            Version_869_870()
        End If
        If MiVersion = "7.870" Then
            Version_870_871()
        End If
        If MiVersion = "7.871" Then
            Version_871_872()
        End If
        If MiVersion = "7.872" Then
            Version_872_873()
        End If
        If MiVersion = "7.873" Then
            Version_873_874()
        End If
        If MiVersion = "7.874" Then
            Version_874_875()
        End If
        If MiVersion = "7.875" Then
            Version_875_876()
        End If
        If MiVersion = "7.876" Then
            Version_876_877()
        End If
        If MiVersion = "7.877" Then
            Version_877_878()
        End If
        If MiVersion = "7.878" Then
            Version_878_879()
        End If
        If MiVersion = "7.879" Then
            Version_879_880()
        End If
        If MiVersion = "7.880" Then
            Version_880_881()
        End If
        If MiVersion = "7.881" Then
            Version_881_882()
        End If
        If MiVersion = "7.882" Then
            Version_882_883()
        End If
        If MiVersion = "7.883" Then
            Version_883_884()
        End If
        If MiVersion = "7.884" Then
            Version_884_885()
        End If
        If MiVersion = "7.885" Then
            Version_885_886()
        End If
        If MiVersion = "7.886" Then
            Version_886_887()
        End If
        If MiVersion = "7.887" Then
            Version_887_888()
        End If
        If MiVersion = "7.888" Then
            Version_888_889()
        End If
        If MiVersion = "7.889" Then
            Version_889_890()
        End If
        If MiVersion = "7.890" Then
            Version_890_891()
        End If
        If MiVersion = "7.891" Then
            Version_891_892()
        End If
        If MiVersion = "7.892" Then
            Version_892_893()
        End If
        If MiVersion = "7.893" Then
            Version_893_894()
        End If
        If MiVersion = "7.894" Then
            Version_894_895()
        End If
        If MiVersion = "7.895" Then
            Version_895_896()
        End If
        If MiVersion = "7.896" Then
            Version_896_897()
        End If
        If MiVersion = "7.897" Then
            Version_897_898()
        End If
        If MiVersion = "7.898" Then
            Version_898_899()
        End If
        If MiVersion = "7.899" Then
            Version_899_900()
        End If
        If MiVersion = "7.900" Then
            Version_900_901()
        End If
        If MiVersion = "7.901" Then
            Version_901_902()
        End If
        If MiVersion = "7.902" Then
            Version_902_903()
        End If
        If MiVersion = "7.903" Then
            Version_903_904()
        End If
        If MiVersion = "7.904" Then
            Version_904_905()
        End If
        If MiVersion = "7.905" Then
            Version_905_906()
        End If
        If MiVersion = "7.906" Then
            Version_906_907()
        End If
        If MiVersion = "7.907" Then
            Version_907_908()
        End If
        If MiVersion = "7.908" Then
            Version_908_909()
        End If
        If MiVersion = "7.909" Then
            Version_909_910()
        End If
        If MiVersion = "7.910" Then
            Version_910_911()
        End If
        If MiVersion = "7.911" Then
            Version_911_912()
        End If
        If MiVersion = "7.912" Then
            Version_912_913()
        End If
        If MiVersion = "7.913" Then
            Version_913_914()
        End If
        If MiVersion = "7.914" Then
            Version_914_915()
        End If
        If MiVersion = "7.915" Then
            Version_915_916()
        End If
        If MiVersion = "7.916" Then
            Version_916_917()
        End If
        If MiVersion = "7.917" Then
            Version_917_918()
        End If
        If MiVersion = "7.918" Then
            Version_918_919()
        End If
        If MiVersion = "7.919" Then
            Version_919_920()
        End If
        If MiVersion = "7.920" Then
            Version_920_921()
        End If
        If MiVersion = "7.921" Then
            Version_921_922()
        End If
        If MiVersion = "7.922" Then
            Version_922_923()
        End If
        If MiVersion = "7.923" Then
            Version_923_924()
        End If
        If MiVersion = "7.924" Then
            Version_924_925()
        End If
        If MiVersion = "7.925" Then
            Version_925_926()
        End If
        If MiVersion = "7.926" Then
            Version_926_927()
        End If
        If MiVersion = "7.927" Then
            Version_927_928()
        End If
        If MiVersion = "7.928" Then
            Version_928_929()
        End If
        If MiVersion = "7.929" Then
            Version_929_930()
        End If
        If MiVersion = "7.930" Then
            Version_930_931()
        End If
        If MiVersion = "7.931" Then
            Version_931_932()
        End If
        If MiVersion = "7.932" Then
            Version_932_933()
        End If
        If MiVersion = "7.933" Then
            Version_933_934()
        End If
        If MiVersion = "7.934" Then
            Version_934_935()
        End If
        If MiVersion = "7.935" Then
            Version_935_936()
        End If
        If MiVersion = "7.936" Then
            Version_936_937()
        End If
        If MiVersion = "7.937" Then
            Version_937_938()
        End If
        If MiVersion = "7.938" Then
            Version_938_939()
        End If
        If MiVersion = "7.939" Then
            Version_939_940()
        End If
        If MiVersion = "7.940" Then
            Version_940_941()
        End If
        If MiVersion = "7.941" Then
            Version_941_942()
        End If
        If MiVersion = "7.942" Then
            Version_942_943()
        End If
        If MiVersion = "7.943" Then
            Version_943_944()
        End If
        If MiVersion = "7.944" Then
            Version_944_945()
        End If
        If MiVersion = "7.945" Then
            Version_945_946()
        End If
        If MiVersion = "7.946" Then
            Version_946_947()
        End If
        If MiVersion = "7.947" Then
            Version_947_948()
        End If
        If MiVersion = "7.948" Then
            Version_948_949()
        End If
        If MiVersion = "7.949" Then
            Version_949_950()
        End If
        If MiVersion = "7.950" Then
            Version_950_951()
        End If
        If MiVersion = "7.951" Then
            Version_951_952()
        End If
        If MiVersion = "7.952" Then
            Version_952_953()
        End If
        If MiVersion = "7.953" Then
            Version_953_954()
        End If
        If MiVersion = "7.954" Then
            Version_954_955()
        End If
        If MiVersion = "7.955" Then
            Version_955_956()
        End If
        If MiVersion = "7.956" Then
            Version_956_957()
        End If
        If MiVersion = "7.957" Then
            Version_957_958()
        End If
        If MiVersion = "7.958" Then
            Version_958_959()
        End If
        If MiVersion = "7.959" Then
            Version_959_960()
        End If
        If MiVersion = "7.960" Then
            Version_960_961()
        End If
        If MiVersion = "7.961" Then
            Version_961_962()
        End If
        If MiVersion = "7.962" Then
            Version_962_963()
        End If
        If MiVersion = "7.963" Then
            Version_963_964()
        End If
        If MiVersion = "7.964" Then
            Version_964_965()
        End If
        If MiVersion = "7.965" Then
            Version_965_966()
        End If
        If MiVersion = "7.966" Then
            Version_966_967()
        End If
        If MiVersion = "7.967" Then
            Version_967_968()
        End If
        If MiVersion = "7.968" Then
            Version_968_969()
        End If
        If MiVersion = "7.969" Then
            Version_969_970()
        End If
        If MiVersion = "7.970" Then
            Version_970_971()
        End If
        If MiVersion = "7.971" Then
            Version_971_972()
        End If
        If MiVersion = "7.972" Then
            Version_972_973()
        End If
        If MiVersion = "7.973" Then
            Version_973_974()
        End If
        If MiVersion = "7.974" Then
            Version_974_975()
        End If
        If MiVersion = "7.975" Then
            Version_975_976()
        End If
        If MiVersion = "7.976" Then
            Version_976_977()
        End If
        If MiVersion = "7.977" Then
            Version_977_978()
        End If
        If MiVersion = "7.978" Then
            Version_978_979()
        End If
        If MiVersion = "7.979" Then
            Version_979_980()
        End If
        If MiVersion = "7.980" Then
            Version_980_981()
        End If
        If MiVersion = "7.981" Then
            Version_981_982()
        End If
        If MiVersion = "7.982" Then
            Version_982_983()
        End If
        If MiVersion = "7.983" Then
            Version_983_984()
        End If
        If MiVersion = "7.984" Then
            Version_984_985()
        End If
        If MiVersion = "7.985" Then
            Version_985_986()
        End If
        If MiVersion = "7.986" Then
            Version_986_987()
        End If
        If MiVersion = "7.987" Then
            Version_987_988()
        End If
        If MiVersion = "7.988" Then
            Version_988_989()
        End If
        If MiVersion = "7.989" Then
            Version_989_990()
        End If
        If MiVersion = "7.990" Then
            Version_990_991()
        End If
        If MiVersion = "7.991" Then
            Version_991_992()
        End If
        If MiVersion = "7.992" Then
            Version_992_993()
        End If
        If MiVersion = "7.993" Then
            Version_993_994()
        End If
        If MiVersion = "7.994" Then
            Version_994_995()
        End If
        If MiVersion = "7.995" Then
            Version_995_996()
        End If
        If MiVersion = "7.996" Then
            Version_996_997()
        End If
        If MiVersion = "7.997" Then
            Version_997_998()
        End If
        ' Across the jump from three to four digits, text order and numeric order both part from
        ' block order. As text, "7.1000" sorts before "7.999" because "1" comes before "9". As
        ' numbers, 7.1000 equals 7.1, which is also smaller than 7.999. Yet the block for "7.1000"
        ' has to come after this one. Only the position of the blocks in this list gives the order
        ' in which the steps run.
        If MiVersion = "7.998" Then
            Version_998_999()
        End If
        If MiVersion = "7.999" Then
            ' This is the last block with a three-digit version string. A step that leaves
            ' MiVersion at "7.1000" hands over to the four-digit blocks that follow. Those are
            ' compared the same way, by exact text.
            Version_999_1000()
        End If
        ' From here on the string after "7." has four digits with no padding. A version written as
        ' "7.01000" or "7.1,000" would match nothing.
        If MiVersion = "7.1000" Then
            ' A step that moves MiVersion forward by more than one version skips the blocks for
            ' the versions it passed over. Blocks after its new value still run if their strings
            ' match. A step that moved MiVersion back to an earlier string would not rerun earlier
            ' blocks in this call, because the chain is evaluated top to bottom only once.
            Version_1000_1001()
        End If
        ' Read as numbers, four-digit versions also fall between three-digit ones. Val("7.1001")
        ' is 7.1001, which lies between 7.100 and 7.101. Sorting the blocks by numeric value would
        ' place this one right after the block for "7.100". A pass over that order would run
        ' Version_1001_1002 before Version_101_102. The text comparison used here is unaffected by
        ' this, as long as the blocks keep their present order.
        If MiVersion = "7.1001" Then
            Version_1001_1002()
        End If
        If MiVersion = "7.1002" Then
            Version_1002_1003()
        End If
        If MiVersion = "7.1003" Then
            Version_1003_1004()
        End If
        If MiVersion = "7.1004" Then
            Version_1004_1005()
        End If
        If MiVersion = "7.1005" Then
            Version_1005_1006()
        End If
        If MiVersion = "7.1006" Then
            Version_1006_1007()
        End If
        If MiVersion = "7.1007" Then
            Version_1007_1008()
        End If
        If MiVersion = "7.1008" Then
            Version_1008_1009()
        End If
        ' The carry from 1009 to 1010 keeps the width at four digits, so the rule of writing the
        ' integer with at least three digits still holds. Formatting 1010 with the pattern "000"
        ' gives "1010", and formatting 10 gives "010". That one rule produces every literal in the
        ' chain, from "7.000" to "7.1164".
        If MiVersion = "7.1009" Then
            Version_1009_1010()
        End If
        If MiVersion = "7.1010" Then
            Version_1010_1011()
        End If
        If MiVersion = "7.1011" Then
            Version_1011_1012()
        End If
        If MiVersion = "7.1012" Then
            Version_1012_1013()
        End If
        If MiVersion = "7.1013" Then
            Version_1013_1014()
        End If
        If MiVersion = "7.1014" Then
            Version_1014_1015()
        End If
        If MiVersion = "7.1015" Then
            Version_1015_1016()
        End If
        If MiVersion = "7.1016" Then
            Version_1016_1017()
        End If
        If MiVersion = "7.1017" Then
            Version_1017_1018()
        End If
        If MiVersion = "7.1018" Then
            Version_1018_1019()
        End If
        If MiVersion = "7.1019" Then
            Version_1019_1020()
        End If
        If MiVersion = "7.1020" Then
            Version_1020_1021()
        End If
        If MiVersion = "7.1021" Then
            Version_1021_1022()
        End If
        If MiVersion = "7.1022" Then
            Version_1022_1023()
        End If
        If MiVersion = "7.1023" Then
            Version_1023_1024()
        End If
        If MiVersion = "7.1024" Then
            Version_1024_1025()
        End If
        If MiVersion = "7.1025" Then
            Version_1025_1026()
        End If
        If MiVersion = "7.1026" Then
            Version_1026_1027()
        End If
        If MiVersion = "7.1027" Then
            Version_1027_1028()
        End If
        If MiVersion = "7.1028" Then
            Version_1028_1029()
        End If
        If MiVersion = "7.1029" Then
            Version_1029_1030()
        End If
        If MiVersion = "7.1030" Then
            Version_1030_1031()
        End If
        If MiVersion = "7.1031" Then
            Version_1031_1032()
        End If
        If MiVersion = "7.1032" Then
            Version_1032_1033()
        End If
        If MiVersion = "7.1033" Then
            Version_1033_1034()
        End If
        If MiVersion = "7.1034" Then
            Version_1034_1035()
        End If
        If MiVersion = "7.1035" Then
            Version_1035_1036()
        End If
        If MiVersion = "7.1036" Then
            Version_1036_1037()
        End If
        If MiVersion = "7.1037" Then
            Version_1037_1038()
        End If
        If MiVersion = "7.1038" Then
            Version_1038_1039()
        End If
        If MiVersion = "7.1039" Then
            Version_1039_1040()
        End If
        ' Among the four-digit strings, text order matches block order again, because all of them
        ' have six characters: "7.1040" follows "7.1039" as text. The mismatch appears only across
        ' the boundary after "7.999". Sorting the literals as text therefore checks block order
        ' within each width, but it does not check it across the two widths.
        If MiVersion = "7.1040" Then
            Version_1040_1041()
        End If
        If MiVersion = "7.1041" Then
            Version_1041_1042()
        End If
        If MiVersion = "7.1042" Then
            Version_1042_1043()
        End If
        If MiVersion = "7.1043" Then
            Version_1043_1044()
        End If
        If MiVersion = "7.1044" Then
            Version_1044_1045()
        End If
        If MiVersion = "7.1045" Then
            Version_1045_1046()
        End If
        If MiVersion = "7.1046" Then
            Version_1046_1047()
        End If
        If MiVersion = "7.1047" Then
            Version_1047_1048()
        End If
        If MiVersion = "7.1048" Then
            Version_1048_1049()
        End If
        If MiVersion = "7.1049" Then
            Version_1049_1050()
        End If
        If MiVersion = "7.1050" Then
            Version_1050_1051()
        End If
        If MiVersion = "7.1051" Then
            Version_1051_1052()
        End If
        If MiVersion = "7.1052" Then
            Version_1052_1053()
        End If
        If MiVersion = "7.1053" Then
            Version_1053_1054()
        End If
        If MiVersion = "7.1054" Then
            Version_1054_1055()
        End If
        If MiVersion = "7.1055" Then
            Version_1055_1056()
        End If
        If MiVersion = "7.1056" Then
            Version_1056_1057()
        End If
        If MiVersion = "7.1057" Then
            Version_1057_1058()
        End If
        If MiVersion = "7.1058" Then
            Version_1058_1059()
        End If
        If MiVersion = "7.1059" Then
            Version_1059_1060()
        End If
        If MiVersion = "7.1060" Then
            Version_1060_1061()
        End If
        If MiVersion = "7.1061" Then
            Version_1061_1062()
        End If
        If MiVersion = "7.1062" Then
            Version_1062_1063()
        End If
        If MiVersion = "7.1063" Then
            Version_1063_1064()
        End If
        If MiVersion = "7.1064" Then
            Version_1064_1065()
        End If
        If MiVersion = "7.1065" Then
            Version_1065_1066()
        End If
        If MiVersion = "7.1066" Then
            Version_1066_1067()
        End If
        If MiVersion = "7.1067" Then
            Version_1067_1068()
        End If
        If MiVersion = "7.1068" Then
            Version_1068_1069()
        End If
        If MiVersion = "7.1069" Then
            Version_1069_1070()
        End If
        If MiVersion = "7.1070" Then
            Version_1070_1071()
        End If
        If MiVersion = "7.1071" Then
            Version_1071_1072()
        End If
        If MiVersion = "7.1072" Then
            Version_1072_1073()
        End If
        If MiVersion = "7.1073" Then
            Version_1073_1074()
        End If
        If MiVersion = "7.1074" Then
            Version_1074_1075()
        End If
        If MiVersion = "7.1075" Then
            Version_1075_1076()
        End If
        If MiVersion = "7.1076" Then
            Version_1076_1077()
        End If
        If MiVersion = "7.1077" Then
            Version_1077_1078()
        End If
        If MiVersion = "7.1078" Then
            Version_1078_1079()
        End If
        If MiVersion = "7.1079" Then
            Version_1079_1080()
        End If
        If MiVersion = "7.1080" Then
            Version_1080_1081()
        End If
        If MiVersion = "7.1081" Then
            Version_1081_1082()
        End If
        If MiVersion = "7.1082" Then
            Version_1082_1083()
        End If
        If MiVersion = "7.1083" Then
            Version_1083_1084()
        End If
        If MiVersion = "7.1084" Then
            Version_1084_1085()
        End If
        If MiVersion = "7.1085" Then
            Version_1085_1086()
        End If
        If MiVersion = "7.1086" Then
            Version_1086_1087()
        End If
        If MiVersion = "7.1087" Then
            Version_1087_1088()
        End If
        If MiVersion = "7.1088" Then
            Version_1088_1089()
        End If
        If MiVersion = "7.1089" Then
            Version_1089_1090()
        End If
        If MiVersion = "7.1090" Then
            Version_1090_1091()
        End If
        If MiVersion = "7.1091" Then
            Version_1091_1092()
        End If
        If MiVersion = "7.1092" Then
            Version_1092_1093()
        End If
        If MiVersion = "7.1093" Then
            Version_1093_1094()
        End If
        If MiVersion = "7.1094" Then
            Version_1094_1095()
        End If
        If MiVersion = "7.1095" Then
            Version_1095_1096()
        End If
        If MiVersion = "7.1096" Then
            Version_1096_1097()
        End If
        If MiVersion = "7.1097" Then
            Version_1097_1098()
        End If
        If MiVersion = "7.1098" Then
            Version_1098_1099()
        End If
        If MiVersion = "7.1099" Then
            Version_1099_1100()
        End If
        If MiVersion = "7.1100" Then
            Version_1100_1101()
        End If
        If MiVersion = "7.1101" Then
            Version_1101_1102()
        End If
        If MiVersion = "7.1102" Then
            Version_1102_1103()
        End If
        If MiVersion = "7.1103" Then
            Version_1103_1104()
        End If
        If MiVersion = "7.1104" Then
            Version_1104_1105()
        End If
        If MiVersion = "7.1105" Then
            Version_1105_1106()
        End If
        If MiVersion = "7.1106" Then
            Version_1106_1107()
        End If
        If MiVersion = "7.1107" Then
            Version_1107_1108()
        End If
        If MiVersion = "7.1108" Then
            Version_1108_1109()
        End If
        If MiVersion = "7.1109" Then
            Version_1109_1110()
        End If
        If MiVersion = "7.1110" Then
            Version_1110_1111()
        End If
        If MiVersion = "7.1111" Then
            Version_1111_1112()
        End If
        If MiVersion = "7.1112" Then
            Version_1112_1113()
        End If
        If MiVersion = "7.1113" Then
            Version_1113_1114()
        End If
        If MiVersion = "7.1114" Then
            Version_1114_1115()
        End If
        If MiVersion = "7.1115" Then
            Version_1115_1116()
        End If
        If MiVersion = "7.1116" Then
            Version_1116_1117()
        End If
        If MiVersion = "7.1117" Then
            Version_1117_1118()
        End If
        If MiVersion = "7.1118" Then
            Version_1118_1119()
        End If
        If MiVersion = "7.1119" Then
            Version_1119_1120()
        End If
        If MiVersion = "7.1120" Then
            Version_1120_1121()
        End If
        If MiVersion = "7.1121" Then
            Version_1121_1122()
        End If
        If MiVersion = "7.1122" Then
            Version_1122_1123()
        End If
        If MiVersion = "7.1123" Then
            Version_1123_1124()
        End If
        If MiVersion = "7.1124" Then
            Version_1124_1125()
        End If
        If MiVersion = "7.1125" Then
            Version_1125_1126()
        End If
        If MiVersion = "7.1126" Then
            Version_1126_1127()
        End If
        If MiVersion = "7.1127" Then
            Version_1127_1128()
        End If
        If MiVersion = "7.1128" Then
            Version_1128_1129()
        End If
        If MiVersion = "7.1129" Then
            Version_1129_1130()
        End If
        If MiVersion = "7.1130" Then
            Version_1130_1131()
        End If
        If MiVersion = "7.1131" Then
            Version_1131_1132()
        End If
        If MiVersion = "7.1132" Then
            Version_1132_1133()
        End If
        If MiVersion = "7.1133" Then
            Version_1133_1134()
        End If
        If MiVersion = "7.1134" Then
            Version_1134_1135()
        End If
        If MiVersion = "7.1135" Then
            Version_1135_1136()
        End If
        If MiVersion = "7.1136" Then
            Version_1136_1137()
        End If
        If MiVersion = "7.1137" Then
            Version_1137_1138()
        End If
        If MiVersion = "7.1138" Then
            Version_1138_1139()
        End If
        If MiVersion = "7.1139" Then
            Version_1139_1140()
        End If
        If MiVersion = "7.1140" Then
            Version_1140_1141()
        End If
        If MiVersion = "7.1141" Then
            Version_1141_1142()
        End If
        If MiVersion = "7.1142" Then
            Version_1142_1143()
        End If
        If MiVersion = "7.1143" Then
            Version_1143_1144()
        End If
        If MiVersion = "7.1144" Then
            Version_1144_1145()
        End If
        If MiVersion = "7.1145" Then
            Version_1145_1146()
        End If
        If MiVersion = "7.1146" Then
            Version_1146_1147()
        End If
        If MiVersion = "7.1147" Then
            Version_1147_1148()
        End If
        If MiVersion = "7.1148" Then
            Version_1148_1149()
        End If
        If MiVersion = "7.1149" Then
            Version_1149_1150()
        End If
        If MiVersion = "7.1150" Then
            Version_1150_1151()
        End If
        If MiVersion = "7.1151" Then
            Version_1151_1152()
        End If
        If MiVersion = "7.1152" Then
            Version_1152_1153()
        End If
        If MiVersion = "7.1153" Then
            Version_1153_1154()
        End If
        If MiVersion = "7.1154" Then
            Version_1154_1155()
        End If
        If MiVersion = "7.1155" Then
            Version_1155_1156()
        End If
        If MiVersion = "7.1156" Then
            Version_1156_1157()
        End If
        If MiVersion = "7.1157" Then
            Version_1157_1158()
        End If
        If MiVersion = "7.1158" Then
            Version_1158_1159()
        End If
        If MiVersion = "7.1159" Then
            Version_1159_1160()
        End If
        ' Near the end the counts are small. With one-by-one steps, a start at "7.1160" runs five
        ' steps, Version_1160_1161 through Version_1164_1165, after more than eleven hundred false
        ' tests above. An up-to-date start pays only for the false tests, while lagging data pays
        ' for the false tests plus the steps.
        If MiVersion = "7.1160" Then
            Version_1160_1161()
        End If
        ' The chain tests 1165 distinct strings: one thousand three-digit ones from "7.000" to
        ' "7.999" and 165 four-digit ones from "7.1000" to "7.1164". A stored version equal to one
        ' of them always leads to at least one step running, since every test above its block is
        ' false and its own test is true. Any other string leads to no step at all.
        If MiVersion = "7.1161" Then
            Version_1161_1162()
        End If
        If MiVersion = "7.1162" Then
            Version_1162_1163()
        End If
        If MiVersion = "7.1163" Then
            Version_1163_1164()
        End If
        If MiVersion = "7.1164" Then
            ' Last step in the chain. If it leaves MiVersion at "7.1165", no block matches that
            ' value and the method goes straight to the notice and flag reset. A further step
            ' belongs in a new block after this one, for example If MiVersion = "7.1165" Then
            ' Version_1165_1166().
            Version_1164_1165()
        End If

        ' The notice needs both flags True. Ver_Distribuida is only the local set at the top of
        ' this method, and Glo_Desarrollo is read as it stands when the chain has finished.
        If Ver_Distribuida And Glo_Desarrollo Then
            ' MsgBox is modal. Startup waits here until the notice is dismissed, and
            ' Comprobando_Version is still True while it is on screen.
            MsgBox("***************************************************************" & vbCrLf &
            "***************************************************************" & vbCrLf &
            "***************************************************************" & vbCrLf &
            "PENDIENTE NUEVAVER PENDIENTE NUEVA VER PENDIENTE_NUEVAVER" & vbCrLf &
            "***************************************************************" & vbCrLf &
            "***************************************************************" & vbCrLf &
            "***************************************************************" & vbCrLf &
            " ")
        End If

        ' Reached only when every block above returned without throwing. After this the rest of
        ' the program sees the version check as finished.
        Comprobando_Version = False

    End Sub

End Class
