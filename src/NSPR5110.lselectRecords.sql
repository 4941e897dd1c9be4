SELECT CAST(? AS varchar) AS PRINT_MODE, B.*
  FROM T_BATCH B
 WHERE B.DATE_INPUT = make_date(CAST(? AS integer), CAST(? AS integer), CAST(? AS integer))
 ORDER BY B.NO_BATCH
