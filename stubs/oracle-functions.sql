-- Part of the Oracle database stand-in (see db.sh): the Oracle functions that the pages' WHERE
-- fragments use and MariaDB lacks, as stored functions. Written in MariaDB's own syntax, so the
-- session leaves ORACLE mode while they are created.
SET SESSION sql_mode = '';
DELIMITER //
-- TO_DATE(text, format) for the formats the code uses: dd/MM/yyyy, dd/mm/yyyy, dd/MM/yyyy hh24:mi:ss.
CREATE FUNCTION TO_DATE(txt VARCHAR(40), fmt VARCHAR(40)) RETURNS DATETIME DETERMINISTIC
BEGIN
    RETURN STR_TO_DATE(txt, REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(UPPER(fmt),
        'HH24', '%H'), 'YYYY', '%Y'), 'MM', '%m'), 'MI', '%i'), 'DD', '%d'), 'SS', '%s'));
END//
-- TRUNC(date): the date at midnight.
CREATE FUNCTION TRUNC(d DATETIME) RETURNS DATETIME DETERMINISTIC
BEGIN
    RETURN CAST(DATE(d) AS DATETIME);
END//
DELIMITER ;
