' Copies product master rows for one company and one start date from SYOHN into SSYOHN and into
' LASTSIIRE. The rows of BAIHN_TAX for that company and date decide which products are touched.
' Each Private function builds one Oracle MERGE as literal SQL text, runs it through the shared
' command mcmdMate_Tax and logs the affected-row count. It returns True on success; on an
' exception it logs the error and the full SQL and returns False. Both statements read only
' BAIHN_TAX and SYOHN and write different tables, so neither depends on the other having run
' first, and neither commits nor rolls back.
Imports SK0722.ModSK0722_Main
Imports NnsTextBox
Imports System.Data.OracleClient
Partial Public Class mFrmSK0722
    Inherits System.Windows.Forms.Form

#Region "消費税関連 module変数"
    ' ********************************************************************************
    '   moduleレベル変数 - 消費税関連
    ' ********************************************************************************
#End Region

#Region "消費税関連 更新処理"
    ' ********************************************************************************
    '   SSYOHN更新 (予約価格変更)
    ' ********************************************************************************
    Private Function Fnc予約価格変更_SSYOHN() As Boolean

        ' Upserts SSYOHN from SYOHN for every product listed in BAIHN_TAX for the configured
        ' company and start date. blnRtn starts True and only the Catch block sets it False, so
        ' False means executing the command threw. A run that merges zero rows still returns True.
        Dim blnRtn As Boolean = True
        ' The statement is built by appending one fixed-width fragment per line, each ending in
        ' vbCrLf, so the text written to the log on failure keeps its line layout. Only the
        ' company and start-date values are spliced in at run time; every other fragment is
        ' constant.
        Dim ssyoSql As String = ""
        ' Receives the row count from ExecuteNonQuery. For a MERGE, Oracle counts inserted plus
        ' updated rows together, and the value is used only for the log line.
        Dim lngRtn As Integer
        'SSYOHN
        ssyoSql = ssyoSql & "MERGE INTO SSYOHN dst                             " & vbCrLf
        ' The USING subquery builds the source set: one row per BAIHN_TAX entry that has a SYOHN
        ' row. Oracle lets each destination row be matched by at most one source row. If the join
        ' yields two rows with the same KAISYA, TENPO and JAN for this STRDATE, the whole MERGE
        ' fails and nothing is written.
        ssyoSql = ssyoSql & "    USING (                                       " & vbCrLf
        ' Only KAISYA, TENPO and JAN come from BAIHN_TAX; every other selected value is read from
        ' SYOHN. The values written to SSYOHN are therefore whatever SYOHN holds when this runs,
        ' not anything stored in BAIHN_TAX.
        ssyoSql = ssyoSql & "        SELECT     bh.KAISYA       AS KAISYA      " & vbCrLf
        ssyoSql = ssyoSql & "                 , bh.TENPO        AS TENPO       " & vbCrLf
        ' JAN is selected under its BAIHN_TAX name even though it equals SYOHN's CD through the
        ' join; the ON clause and the insert both refer to it as src.JAN.
        ssyoSql = ssyoSql & "                 , bh.JAN          AS JAN         " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SCD          AS SCD         " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.NM           AS NM          " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KANA         AS KANA        " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKU       AS KIKAKU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.BUMON        AS BUMON       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.MAKER        AS MAKER       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.CLASS        AS CLASS       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.REPOT        AS REPOT       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.HINBAN       AS HINBAN      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.COLOR        AS COLOR       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SSIZE        AS SSIZE       " & vbCrLf
        ' URITAX and SIRTAX are copied like every other column. Nothing in this statement
        ' recalculates an amount or a tax; it is a straight column-for-column copy.
        ssyoSql = ssyoSql & "                 , sh.URITAX       AS URITAX      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SIRTAX       AS SIRTAX      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.ITAK         AS ITAK        " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SETKUB       AS SETKUB      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.NKUBN1       AS NKUBN1      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.NKUBN2       AS NKUBN2      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.PBAISU       AS PBAISU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.MIX          AS MIX         " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TANABAN      AS TANABAN     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TANTO        AS TANTO       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SYUKYU       AS SYUKYU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DOSUU        AS DOSUU       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.YOURYOU      AS YOURYOU     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.IRISUU       AS IRISUU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TANI         AS TANI        " & vbCrLf
        ' The amount columns from TEIKA through KUKIN3 are taken from SYOHN unchanged. For
        ' example, if SYOHN holds UKIN 100 for a product, that SSYOHN row ends with UKIN 100
        ' whether it was updated or inserted.
        ssyoSql = ssyoSql & "                 , sh.TEIKA        AS TEIKA       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.IDKIN        AS IDKIN       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SIIRE        AS SIIRE       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKINS        AS UKINS       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKIN         AS UKIN        " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKINS        AS DKINS       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKIN         AS DKIN        " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TUKINS       AS TUKINS      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TUKIN        AS TUKIN       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TDKINS       AS TDKINS      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TDKIN        AS TDKIN       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SIIRE1       AS SIIRE1      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKINS1       AS UKINS1      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKIN1        AS UKIN1       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKINS1       AS DKINS1      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKIN1        AS DKIN1       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SIIRE2       AS SIIRE2      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKINS2       AS UKINS2      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UKIN2        AS UKIN2       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKINS2       AS DKINS2      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DKIN2        AS DKIN2       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KUKIN1       AS KUKIN1      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KUKIN2       AS KUKIN2      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KUKIN3       AS KUKIN3      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.UDATE        AS UDATE       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SETDATE      AS SETDATE     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.HENDATE      AS HENDATE     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.DELDATE      AS DELDATE     " & vbCrLf
        ' KOSDATE, KOSTIME, TNMTNO and PGMID are also copied from SYOHN. Unlike the LASTSIIRE
        ' merge below, this statement does not stamp rows with this run's date, time, terminal or
        ' program ID.
        ssyoSql = ssyoSql & "                 , sh.KOSDATE      AS KOSDATE     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KOSTIME      AS KOSTIME     " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.TNMTNO       AS TNMTNO      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.PGMID        AS PGMID       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SSDATE       AS SSDATE      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.ESDATE       AS ESDATE      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.COLONO       AS COLONO      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.SIZENO       AS SIZENO      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KISETU       AS KISETU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.GENKA        AS GENKA       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.PRES         AS PRES        " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD1     AS KIKAKCD1    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD2     AS KIKAKCD2    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD3     AS KIKAKCD3    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD4     AS KIKAKCD4    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD5     AS KIKAKCD5    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KIKAKCD6     AS KIKAKCD6    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.HINKUBN1     AS HINKUBN1    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.HINKUBN2     AS HINKUBN2    " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.ZKOSU        AS ZKOSU       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.ZDKEI        AS ZDKEI       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.ZUKEI        AS ZUKEI       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.OPEN1        AS OPEN1       " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KINKYU       AS KINKYU      " & vbCrLf
        ssyoSql = ssyoSql & "                 , sh.KDATE        AS KDATE       " & vbCrLf
        ' DELFLAG is the constant 0 rather than a SYOHN column, so every merged SSYOHN row ends
        ' with DELFLAG 0. A matched row that carried 1 is set back to 0, and inserted rows start
        ' at 0.
        ssyoSql = ssyoSql & "                 , 0               AS DELFLAG     " & vbCrLf
        ' Comma join: the WHERE conditions below carry both the filter and the join. Dropping any
        ' of the three join conditions would pair BAIHN_TAX rows with SYOHN rows from other stores
        ' or other products.
        ssyoSql = ssyoSql & "          FROM     BAIHN_TAX bh                   " & vbCrLf
        ssyoSql = ssyoSql & "                 , SYOHN     sh                   " & vbCrLf
        ' The company value is concatenated as unquoted text, so its ToString result must read as
        ' a numeric literal. With company 1, this line becomes bh.KAISYA = 1.
        ssyoSql = ssyoSql & "          WHERE    bh.KAISYA  = " & gintIni会社.ToString & vbCrLf
        ' Only BAIHN_TAX rows whose STRDATE equals mintGetDate_Tax exactly are used; rows for
        ' other start dates are ignored. If none match, the MERGE changes nothing and returns 0,
        ' which is logged and reported as success.
        ssyoSql = ssyoSql & "            AND    bh.STRDATE = " & mintGetDate_Tax.ToString & vbCrLf
        ' This is an inner join on company, store and code. A BAIHN_TAX row whose JAN has no SYOHN
        ' row in the same store is skipped without notice and produces no SSYOHN row.
        ssyoSql = ssyoSql & "            AND    bh.KAISYA  = sh.KAISYA         " & vbCrLf
        ssyoSql = ssyoSql & "            AND    bh.TENPO   = sh.TENPO          " & vbCrLf
        ssyoSql = ssyoSql & "            AND    bh.JAN     = sh.CD             " & vbCrLf
        ' The derived table is named src and referenced by every SET and VALUES item below. Its
        ' aliases repeat the SYOHN column names, so each destination column pairs with a source
        ' column of the same name.
        ssyoSql = ssyoSql & "    ) src                                         " & vbCrLf
        ssyoSql = ssyoSql & "    ON (                                          " & vbCrLf
        ' The destination key is KAISYA, TENPO and CD, with CD compared against the BAIHN_TAX JAN.
        ' These three columns alone decide between update and insert.
        ssyoSql = ssyoSql & "            dst.KAISYA = src.KAISYA               " & vbCrLf
        ssyoSql = ssyoSql & "        AND dst.TENPO  = src.TENPO                " & vbCrLf
        ssyoSql = ssyoSql & "        AND dst.CD     = src.JAN                  " & vbCrLf
        ssyoSql = ssyoSql & "    )                                             " & vbCrLf
        ' The SET list leaves out KAISYA, TENPO and CD because Oracle does not allow a MERGE to
        ' update columns referenced in its ON clause. Every other listed column is overwritten
        ' with the SYOHN value.
        ssyoSql = ssyoSql & "    WHEN MATCHED THEN UPDATE                      " & vbCrLf
        ssyoSql = ssyoSql & "        SET  SCD       = src.SCD                  " & vbCrLf
        ssyoSql = ssyoSql & "           , NM        = src.NM                   " & vbCrLf
        ssyoSql = ssyoSql & "           , KANA      = src.KANA                 " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKU    = src.KIKAKU               " & vbCrLf
        ssyoSql = ssyoSql & "           , BUMON     = src.BUMON                " & vbCrLf
        ssyoSql = ssyoSql & "           , MAKER     = src.MAKER                " & vbCrLf
        ssyoSql = ssyoSql & "           , CLASS     = src.CLASS                " & vbCrLf
        ssyoSql = ssyoSql & "           , REPOT     = src.REPOT                " & vbCrLf
        ssyoSql = ssyoSql & "           , HINBAN    = src.HINBAN               " & vbCrLf
        ssyoSql = ssyoSql & "           , COLOR     = src.COLOR                " & vbCrLf
        ssyoSql = ssyoSql & "           , SSIZE     = src.SSIZE                " & vbCrLf
        ssyoSql = ssyoSql & "           , URITAX    = src.URITAX               " & vbCrLf
        ssyoSql = ssyoSql & "           , SIRTAX    = src.SIRTAX               " & vbCrLf
        ssyoSql = ssyoSql & "           , ITAK      = src.ITAK                 " & vbCrLf
        ssyoSql = ssyoSql & "           , SETKUB    = src.SETKUB               " & vbCrLf
        ssyoSql = ssyoSql & "           , NKUBN1    = src.NKUBN1               " & vbCrLf
        ssyoSql = ssyoSql & "           , NKUBN2    = src.NKUBN2               " & vbCrLf
        ssyoSql = ssyoSql & "           , PBAISU    = src.PBAISU               " & vbCrLf
        ssyoSql = ssyoSql & "           , MIX       = src.MIX                  " & vbCrLf
        ssyoSql = ssyoSql & "           , TANABAN   = src.TANABAN              " & vbCrLf
        ssyoSql = ssyoSql & "           , TANTO     = src.TANTO                " & vbCrLf
        ssyoSql = ssyoSql & "           , SYUKYU    = src.SYUKYU               " & vbCrLf
        ssyoSql = ssyoSql & "           , DOSUU     = src.DOSUU                " & vbCrLf
        ssyoSql = ssyoSql & "           , YOURYOU   = src.YOURYOU              " & vbCrLf
        ssyoSql = ssyoSql & "           , IRISUU    = src.IRISUU               " & vbCrLf
        ssyoSql = ssyoSql & "           , TANI      = src.TANI                 " & vbCrLf
        ssyoSql = ssyoSql & "           , TEIKA     = src.TEIKA                " & vbCrLf
        ssyoSql = ssyoSql & "           , IDKIN     = src.IDKIN                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE     = src.SIIRE                " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS     = src.UKINS                " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN      = src.UKIN                 " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS     = src.DKINS                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN      = src.DKIN                 " & vbCrLf
        ssyoSql = ssyoSql & "           , TUKINS    = src.TUKINS               " & vbCrLf
        ssyoSql = ssyoSql & "           , TUKIN     = src.TUKIN                " & vbCrLf
        ssyoSql = ssyoSql & "           , TDKINS    = src.TDKINS               " & vbCrLf
        ssyoSql = ssyoSql & "           , TDKIN     = src.TDKIN                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE1    = src.SIIRE1               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS1    = src.UKINS1               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN1     = src.UKIN1                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS1    = src.DKINS1               " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN1     = src.DKIN1                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE2    = src.SIIRE2               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS2    = src.UKINS2               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN2     = src.UKIN2                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS2    = src.DKINS2               " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN2     = src.DKIN2                " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN1    = src.KUKIN1               " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN2    = src.KUKIN2               " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN3    = src.KUKIN3               " & vbCrLf
        ssyoSql = ssyoSql & "           , UDATE     = src.UDATE                " & vbCrLf
        ssyoSql = ssyoSql & "           , SETDATE   = src.SETDATE              " & vbCrLf
        ssyoSql = ssyoSql & "           , HENDATE   = src.HENDATE              " & vbCrLf
        ssyoSql = ssyoSql & "           , DELDATE   = src.DELDATE              " & vbCrLf
        ssyoSql = ssyoSql & "           , KOSDATE   = src.KOSDATE              " & vbCrLf
        ssyoSql = ssyoSql & "           , KOSTIME   = src.KOSTIME              " & vbCrLf
        ssyoSql = ssyoSql & "           , TNMTNO    = src.TNMTNO               " & vbCrLf
        ssyoSql = ssyoSql & "           , PGMID     = src.PGMID                " & vbCrLf
        ssyoSql = ssyoSql & "           , SSDATE    = src.SSDATE               " & vbCrLf
        ssyoSql = ssyoSql & "           , ESDATE    = src.ESDATE               " & vbCrLf
        ssyoSql = ssyoSql & "           , COLONO    = src.COLONO               " & vbCrLf
        ssyoSql = ssyoSql & "           , SIZENO    = src.SIZENO               " & vbCrLf
        ssyoSql = ssyoSql & "           , KISETU    = src.KISETU               " & vbCrLf
        ssyoSql = ssyoSql & "           , GENKA     = src.GENKA                " & vbCrLf
        ssyoSql = ssyoSql & "           , PRES      = src.PRES                 " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD1  = src.KIKAKCD1             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD2  = src.KIKAKCD2             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD3  = src.KIKAKCD3             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD4  = src.KIKAKCD4             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD5  = src.KIKAKCD5             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD6  = src.KIKAKCD6             " & vbCrLf
        ssyoSql = ssyoSql & "           , HINKUBN1  = src.HINKUBN1             " & vbCrLf
        ssyoSql = ssyoSql & "           , HINKUBN2  = src.HINKUBN2             " & vbCrLf
        ssyoSql = ssyoSql & "           , ZKOSU     = src.ZKOSU                " & vbCrLf
        ssyoSql = ssyoSql & "           , ZDKEI     = src.ZDKEI                " & vbCrLf
        ssyoSql = ssyoSql & "           , ZUKEI     = src.ZUKEI                " & vbCrLf
        ssyoSql = ssyoSql & "           , OPEN1     = src.OPEN1                " & vbCrLf
        ssyoSql = ssyoSql & "           , KINKYU    = src.KINKYU               " & vbCrLf
        ssyoSql = ssyoSql & "           , KDATE     = src.KDATE                " & vbCrLf
        ssyoSql = ssyoSql & "           , DELFLAG   = src.DELFLAG              " & vbCrLf
        ' Products with no SSYOHN row under that key are inserted with the same columns plus the
        ' three key columns. After a successful run, each joined product has an SSYOHN row whose
        ' listed columns equal its SYOHN row, with DELFLAG 0.
        ssyoSql = ssyoSql & "    WHEN NOT MATCHED THEN INSERT                  " & vbCrLf
        ssyoSql = ssyoSql & "        (                                         " & vbCrLf
        ssyoSql = ssyoSql & "             KAISYA                               " & vbCrLf
        ssyoSql = ssyoSql & "           , TENPO                                " & vbCrLf
        ssyoSql = ssyoSql & "           , CD                                   " & vbCrLf
        ssyoSql = ssyoSql & "           , SCD                                  " & vbCrLf
        ssyoSql = ssyoSql & "           , NM                                   " & vbCrLf
        ssyoSql = ssyoSql & "           , KANA                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , BUMON                                " & vbCrLf
        ssyoSql = ssyoSql & "           , MAKER                                " & vbCrLf
        ssyoSql = ssyoSql & "           , CLASS                                " & vbCrLf
        ssyoSql = ssyoSql & "           , REPOT                                " & vbCrLf
        ssyoSql = ssyoSql & "           , HINBAN                               " & vbCrLf
        ssyoSql = ssyoSql & "           , COLOR                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SSIZE                                " & vbCrLf
        ssyoSql = ssyoSql & "           , URITAX                               " & vbCrLf
        ssyoSql = ssyoSql & "           , SIRTAX                               " & vbCrLf
        ssyoSql = ssyoSql & "           , ITAK                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , SETKUB                               " & vbCrLf
        ssyoSql = ssyoSql & "           , NKUBN1                               " & vbCrLf
        ssyoSql = ssyoSql & "           , NKUBN2                               " & vbCrLf
        ssyoSql = ssyoSql & "           , PBAISU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , MIX                                  " & vbCrLf
        ssyoSql = ssyoSql & "           , TANABAN                              " & vbCrLf
        ssyoSql = ssyoSql & "           , TANTO                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SYUKYU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , DOSUU                                " & vbCrLf
        ssyoSql = ssyoSql & "           , YOURYOU                              " & vbCrLf
        ssyoSql = ssyoSql & "           , IRISUU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , TANI                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , TEIKA                                " & vbCrLf
        ssyoSql = ssyoSql & "           , IDKIN                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE                                " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS                                " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS                                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , TUKINS                               " & vbCrLf
        ssyoSql = ssyoSql & "           , TUKIN                                " & vbCrLf
        ssyoSql = ssyoSql & "           , TDKINS                               " & vbCrLf
        ssyoSql = ssyoSql & "           , TDKIN                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE1                               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS1                               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN1                                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS1                               " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN1                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SIIRE2                               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKINS2                               " & vbCrLf
        ssyoSql = ssyoSql & "           , UKIN2                                " & vbCrLf
        ssyoSql = ssyoSql & "           , DKINS2                               " & vbCrLf
        ssyoSql = ssyoSql & "           , DKIN2                                " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN1                               " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN2                               " & vbCrLf
        ssyoSql = ssyoSql & "           , KUKIN3                               " & vbCrLf
        ssyoSql = ssyoSql & "           , UDATE                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SETDATE                              " & vbCrLf
        ssyoSql = ssyoSql & "           , HENDATE                              " & vbCrLf
        ssyoSql = ssyoSql & "           , DELDATE                              " & vbCrLf
        ssyoSql = ssyoSql & "           , KOSDATE                              " & vbCrLf
        ssyoSql = ssyoSql & "           , KOSTIME                              " & vbCrLf
        ssyoSql = ssyoSql & "           , TNMTNO                               " & vbCrLf
        ssyoSql = ssyoSql & "           , PGMID                                " & vbCrLf
        ssyoSql = ssyoSql & "           , SSDATE                               " & vbCrLf
        ssyoSql = ssyoSql & "           , ESDATE                               " & vbCrLf
        ssyoSql = ssyoSql & "           , COLONO                               " & vbCrLf
        ssyoSql = ssyoSql & "           , SIZENO                               " & vbCrLf
        ssyoSql = ssyoSql & "           , KISETU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , GENKA                                " & vbCrLf
        ssyoSql = ssyoSql & "           , PRES                                 " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD1                             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD2                             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD3                             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD4                             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD5                             " & vbCrLf
        ssyoSql = ssyoSql & "           , KIKAKCD6                             " & vbCrLf
        ssyoSql = ssyoSql & "           , HINKUBN1                             " & vbCrLf
        ssyoSql = ssyoSql & "           , HINKUBN2                             " & vbCrLf
        ssyoSql = ssyoSql & "           , ZKOSU                                " & vbCrLf
        ssyoSql = ssyoSql & "           , ZDKEI                                " & vbCrLf
        ssyoSql = ssyoSql & "           , ZUKEI                                " & vbCrLf
        ssyoSql = ssyoSql & "           , OPEN1                                " & vbCrLf
        ssyoSql = ssyoSql & "           , KINKYU                               " & vbCrLf
        ssyoSql = ssyoSql & "           , KDATE                                " & vbCrLf
        ssyoSql = ssyoSql & "           , DELFLAG                              " & vbCrLf
        ssyoSql = ssyoSql & "        ) VALUES (                                " & vbCrLf
        ' The VALUES list must stay in the same order as the column list above it. A column added
        ' to the MERGE needs adding to the SELECT, the SET list, the insert column list and here.
        ssyoSql = ssyoSql & "             src.KAISYA                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TENPO                            " & vbCrLf
        ' The BAIHN_TAX JAN is written into SSYOHN's CD column, mirroring the ON condition. A
        ' rerun for the same date therefore finds and updates the row instead of inserting a
        ' second one.
        ssyoSql = ssyoSql & "           , src.JAN                              " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SCD                              " & vbCrLf
        ssyoSql = ssyoSql & "           , src.NM                               " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KANA                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.BUMON                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.MAKER                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.CLASS                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.REPOT                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.HINBAN                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.COLOR                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SSIZE                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.URITAX                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SIRTAX                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.ITAK                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SETKUB                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.NKUBN1                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.NKUBN2                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.PBAISU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.MIX                              " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TANABAN                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TANTO                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SYUKYU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DOSUU                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.YOURYOU                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.IRISUU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TANI                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TEIKA                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.IDKIN                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SIIRE                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKINS                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKIN                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKINS                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKIN                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TUKINS                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TUKIN                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TDKINS                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TDKIN                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SIIRE1                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKINS1                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKIN1                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKINS1                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKIN1                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SIIRE2                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKINS2                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UKIN2                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKINS2                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DKIN2                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KUKIN1                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KUKIN2                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KUKIN3                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.UDATE                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SETDATE                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.HENDATE                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DELDATE                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KOSDATE                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KOSTIME                          " & vbCrLf
        ssyoSql = ssyoSql & "           , src.TNMTNO                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.PGMID                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SSDATE                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.ESDATE                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.COLONO                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.SIZENO                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KISETU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.GENKA                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.PRES                             " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD1                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD2                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD3                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD4                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD5                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KIKAKCD6                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.HINKUBN1                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.HINKUBN2                         " & vbCrLf
        ssyoSql = ssyoSql & "           , src.ZKOSU                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.ZDKEI                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.ZUKEI                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.OPEN1                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KINKYU                           " & vbCrLf
        ssyoSql = ssyoSql & "           , src.KDATE                            " & vbCrLf
        ssyoSql = ssyoSql & "           , src.DELFLAG                          " & vbCrLf
        ' The last fragment closes the VALUES list without a line break and without a terminating
        ' semicolon. The whole text is sent as a single statement.
        ssyoSql = ssyoSql & "        )                                         "

        ' SSYOHNをUPDATE
        Try
            ' mcmdMate_Tax is shared with the LASTSIIRE merge, and its CommandType and CommandText
            ' are reset here on each call. Its connection and any transaction must already be in
            ' place; ExecuteNonQuery throws if the connection is not open.
            With mcmdMate_Tax
                .CommandType = CommandType.Text
                .CommandText = ssyoSql
                ' Runs synchronously. For example, if the join yields 3 products and 2 of them
                ' already exist in SSYOHN, Oracle updates 2, inserts 1 and this returns 3.
                lngRtn = .ExecuteNonQuery
            End With
            ' Reached only if ExecuteNonQuery did not throw. The count goes to the log and is not
            ' returned, so the caller cannot tell how many rows changed.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SSYOHN , 更新件数 : " & lngRtn.ToString)
        Catch ex As Exception
            ' On any exception, the message and then the complete SQL text are logged. The failing
            ' statement, with its spliced-in company and date, can be read or rerun by hand. The
            ' exception is not rethrown.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SSYOHN , " & ex.Message)
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_SSYOHN , " & ssyoSql)
            ' Oracle undoes the failed MERGE statement itself. Earlier work on the same connection
            ' or transaction is left as it is, for the caller to commit or roll back after seeing
            ' False.
            blnRtn = False
        End Try

        ' True whenever the statement ran, including when it merged zero rows; False only after a
        ' caught exception.
        Return blnRtn

    End Function
    ''' <summary>
    ''' Upserts LASTSIIRE, one row per product and start date. It copies SIIRE, DKIN, DKINS, UKIN
    ''' and UKINS from SYOHN and stamps each row with this run's date, time, terminal and program
    ''' ID. It uses the same filter and join as the SSYOHN merge, so both statements cover the same
    ''' products when run with the same field values.
    ''' </summary>
    Private Function Fnc予約価格変更_LASTSIIRE() As Boolean
        ' Same return convention as the SSYOHN merge: True unless an exception is caught, even if
        ' no row is merged.
        Dim blnRtn As Boolean = True
        Dim sqlTxt As String = ""
        ' Receives the inserted-plus-updated count from ExecuteNonQuery; it is used only for
        ' logging.
        Dim lngRtn As Integer

        'LASTSIIRE
        sqlTxt = sqlTxt & "MERGE INTO LASTSIIRE dst                          " & vbCrLf
        ' The source again takes only keys and STRDATE from BAIHN_TAX and all copied values from
        ' SYOHN. It is restricted to the configured company and to STRDATE equal to
        ' mintGetDate_Tax. A BAIHN_TAX row without a SYOHN row in the same store contributes
        ' nothing.
        sqlTxt = sqlTxt & "    USING (                                       " & vbCrLf
        sqlTxt = sqlTxt & "        SELECT     bh.KAISYA       AS KAISYA      " & vbCrLf
        sqlTxt = sqlTxt & "                 , bh.TENPO        AS TENPO       " & vbCrLf
        sqlTxt = sqlTxt & "                 , bh.JAN          AS JAN         " & vbCrLf
        ' STRDATE is carried into the source so it can serve both as part of the match key and as
        ' the LDATE value of inserted rows.
        sqlTxt = sqlTxt & "                 , bh.STRDATE      AS STRDATE     " & vbCrLf
        ' Only these five columns are copied from SYOHN. Any other LASTSIIRE columns are left
        ' unchanged on update and are not supplied on insert.
        sqlTxt = sqlTxt & "                 , sh.SIIRE        AS SIIRE       " & vbCrLf
        sqlTxt = sqlTxt & "                 , sh.DKIN         AS DKIN        " & vbCrLf
        sqlTxt = sqlTxt & "                 , sh.DKINS        AS DKINS       " & vbCrLf
        sqlTxt = sqlTxt & "                 , sh.UKIN         AS UKIN        " & vbCrLf
        sqlTxt = sqlTxt & "                 , sh.UKINS        AS UKINS       " & vbCrLf
        ' The run stamps are spliced in as unquoted literals, so mintSYSDATE_Tax,
        ' mintSYSDATE_Time_Tax and gintIni端末 must each render as a number. Every source row
        ' receives the same three values, so all rows touched in one call share one stamp.
        sqlTxt = sqlTxt & "                 , " & mintSYSDATE_Tax.ToString & "      AS KOSDATE " & vbCrLf
        sqlTxt = sqlTxt & "                 , " & mintSYSDATE_Time_Tax.ToString & " AS KOSTIME " & vbCrLf
        sqlTxt = sqlTxt & "                 , " & gintIni端末.ToString & "                 AS TNMTNO  " & vbCrLf
        ' The program ID is the only text value and is enclosed in single quotes here. It must not
        ' contain a single quote itself, or the statement will not parse and the function returns
        ' False.
        sqlTxt = sqlTxt & "                 , '" & gstrPGMID & "'                          AS PGMID   " & vbCrLf
        sqlTxt = sqlTxt & "          FROM     BAIHN_TAX bh                   " & vbCrLf
        sqlTxt = sqlTxt & "                 , SYOHN     sh                   " & vbCrLf
        ' These filter values must equal the ones used by the SSYOHN merge for both tables to
        ' describe the same products. Both functions read the same fields, so they agree unless
        ' those fields change between the two calls.
        sqlTxt = sqlTxt & "          WHERE    bh.KAISYA  = " & gintIni会社.ToString & vbCrLf
        sqlTxt = sqlTxt & "            AND    bh.STRDATE = " & mintGetDate_Tax.ToString & vbCrLf
        sqlTxt = sqlTxt & "            AND    bh.KAISYA  = sh.KAISYA         " & vbCrLf
        sqlTxt = sqlTxt & "            AND    bh.TENPO   = sh.TENPO          " & vbCrLf
        sqlTxt = sqlTxt & "            AND    bh.JAN     = sh.CD             " & vbCrLf
        sqlTxt = sqlTxt & "    ) src                                         " & vbCrLf
        sqlTxt = sqlTxt & "    ON (                                          " & vbCrLf
        sqlTxt = sqlTxt & "            dst.KAISYA = src.KAISYA               " & vbCrLf
        sqlTxt = sqlTxt & "        AND dst.TENPO  = src.TENPO                " & vbCrLf
        sqlTxt = sqlTxt & "        AND dst.JAN    = src.JAN                  " & vbCrLf
        ' LDATE is part of the key, so LASTSIIRE keeps a separate row for each start date. A
        ' product merged for two different start dates ends with two rows, while a rerun for the
        ' same start date updates the existing row.
        sqlTxt = sqlTxt & "        AND dst.LDATE  = src.STRDATE              " & vbCrLf
        sqlTxt = sqlTxt & "    )                                             " & vbCrLf
        ' Matched rows get the five copied columns and the four stamp columns replaced. The key
        ' columns are not in the SET list, as Oracle forbids updating ON-clause columns in a
        ' MERGE.
        sqlTxt = sqlTxt & "    WHEN MATCHED THEN UPDATE                      " & vbCrLf
        sqlTxt = sqlTxt & "        SET  SIIRE     = src.SIIRE                " & vbCrLf
        sqlTxt = sqlTxt & "           , DKIN      = src.DKIN                 " & vbCrLf
        sqlTxt = sqlTxt & "           , DKINS     = src.DKINS                " & vbCrLf
        sqlTxt = sqlTxt & "           , UKIN      = src.UKIN                 " & vbCrLf
        sqlTxt = sqlTxt & "           , UKINS     = src.UKINS                " & vbCrLf
        sqlTxt = sqlTxt & "           , KOSDATE   = src.KOSDATE              " & vbCrLf
        sqlTxt = sqlTxt & "           , KOSTIME   = src.KOSTIME              " & vbCrLf
        sqlTxt = sqlTxt & "           , TNMTNO    = src.TNMTNO               " & vbCrLf
        sqlTxt = sqlTxt & "           , PGMID     = src.PGMID                " & vbCrLf
        ' Rows not found under KAISYA, TENPO, JAN and LDATE are inserted with exactly these
        ' thirteen columns. Any other LASTSIIRE column gets its default or null.
        sqlTxt = sqlTxt & "    WHEN NOT MATCHED THEN INSERT                  " & vbCrLf
        sqlTxt = sqlTxt & "        (                                         " & vbCrLf
        sqlTxt = sqlTxt & "             KAISYA                               " & vbCrLf
        sqlTxt = sqlTxt & "           , TENPO                                " & vbCrLf
        sqlTxt = sqlTxt & "           , JAN                                  " & vbCrLf
        sqlTxt = sqlTxt & "           , LDATE                                " & vbCrLf
        sqlTxt = sqlTxt & "           , SIIRE                                " & vbCrLf
        sqlTxt = sqlTxt & "           , DKIN                                 " & vbCrLf
        sqlTxt = sqlTxt & "           , DKINS                                " & vbCrLf
        sqlTxt = sqlTxt & "           , UKIN                                 " & vbCrLf
        sqlTxt = sqlTxt & "           , UKINS                                " & vbCrLf
        sqlTxt = sqlTxt & "           , KOSDATE                              " & vbCrLf
        sqlTxt = sqlTxt & "           , KOSTIME                              " & vbCrLf
        sqlTxt = sqlTxt & "           , TNMTNO                               " & vbCrLf
        sqlTxt = sqlTxt & "           , PGMID                                " & vbCrLf
        sqlTxt = sqlTxt & "        ) VALUES (                                " & vbCrLf
        sqlTxt = sqlTxt & "             src.KAISYA                           " & vbCrLf
        sqlTxt = sqlTxt & "           , src.TENPO                            " & vbCrLf
        sqlTxt = sqlTxt & "           , src.JAN                              " & vbCrLf
        ' STRDATE fills LDATE, matching the ON condition, so the next run for the same start date
        ' finds this row instead of adding another.
        sqlTxt = sqlTxt & "           , src.STRDATE                          " & vbCrLf
        sqlTxt = sqlTxt & "           , src.SIIRE                            " & vbCrLf
        sqlTxt = sqlTxt & "           , src.DKIN                             " & vbCrLf
        sqlTxt = sqlTxt & "           , src.DKINS                            " & vbCrLf
        sqlTxt = sqlTxt & "           , src.UKIN                             " & vbCrLf
        sqlTxt = sqlTxt & "           , src.UKINS                            " & vbCrLf
        sqlTxt = sqlTxt & "           , src.KOSDATE                          " & vbCrLf
        sqlTxt = sqlTxt & "           , src.KOSTIME                          " & vbCrLf
        sqlTxt = sqlTxt & "           , src.TNMTNO                           " & vbCrLf
        sqlTxt = sqlTxt & "           , src.PGMID                            " & vbCrLf
        ' Closing fragment of the VALUES list, with no line break or semicolon, like the SSYOHN
        ' statement.
        sqlTxt = sqlTxt & "        )                                         "

        ' LASTSIIREをUPDATE
        Try
            ' Reuses the shared command object. If the SSYOHN merge ran first, its CommandText is
            ' replaced here; CommandType is set again, so each function works regardless of call
            ' order.
            With mcmdMate_Tax
                .CommandType = CommandType.Text
                .CommandText = sqlTxt
                ' The count is inserted plus updated LASTSIIRE rows. For example, 3 joined
                ' products of which 1 already has a row for this LDATE gives 1 update, 2 inserts
                ' and a count of 3.
                lngRtn = .ExecuteNonQuery
            End With
            ' The count is written to the log only; the caller receives just True.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_LASTSIIRE , 更新件数 : " & lngRtn.ToString)
        Catch ex As Exception
            ' Logs the exception message, then the full statement text including the spliced-in
            ' stamps and program ID, so the exact failing SQL can be inspected.
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_LASTSIIRE , " & ex.Message)
            gobjCommDB.psbログ出力(gstrPGMID & ", Fnc予約価格変更_LASTSIIRE , " & sqlTxt)
            ' The exception is not rethrown. Oracle undoes only this statement, and any earlier
            ' work on the connection is left for the caller to resolve after seeing False.
            blnRtn = False
        End Try

        ' True when the MERGE executed, including zero affected rows; False only after a caught
        ' exception.
        Return blnRtn
    End Function
#End Region

End Class
