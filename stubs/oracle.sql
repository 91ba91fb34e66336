-- Oracle replacement. The page's SQL fragments are Oracle SQL and Oracle can't be had here, so they run on
-- MariaDB in sql_mode=ORACLE with lower_case_table_names=1. These are the Oracle functions that the fragments
-- call and that MariaDB 10.11 lacks, written as stored functions.
SET sql_mode = 'STRICT_TRANS_TABLES';

-- TO_DATE(text, format): the format's Oracle elements, in any case, become STR_TO_DATE's.
CREATE FUNCTION TO_DATE(sText VARCHAR(64), sFormat VARCHAR(64)) RETURNS DATETIME DETERMINISTIC
    RETURN STR_TO_DATE(sText, REPLACE(REPLACE(REPLACE(UPPER(sFormat), 'YYYY', '%Y'), 'MM', '%m'), 'DD', '%d'));

-- TRUNC(datetime): the day, without its time.
CREATE FUNCTION TRUNC(dValue DATETIME) RETURNS DATE DETERMINISTIC
    RETURN DATE(dValue);
