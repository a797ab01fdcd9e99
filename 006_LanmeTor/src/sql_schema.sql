-- Tables of the parts' SQL Server databases, as the visible SQL uses them; the SQL Server stand-in
-- (stubs/SqlClient.vb) creates them on each open where absent.
-- Columns and their order as the visible SQL uses them; every value is kept as text.
-- Parts that need more tables add them here.

-- 006 soltazo_finger: SOLTAZO_ADMIN licence record, one row per account. No row is shipped.
CREATE TABLE IF NOT EXISTS SOLTAZO_FINGER (
    ACCOUNT_ID TEXT, SUPPORT_EXPIRATION_DATE TEXT, FINGER TEXT, NETWORK_ACCESS TEXT,
    LICENSE_TYPE TEXT, FORCE_SOFTWARE_UPDATE TEXT, LICENSE_EXPIRATION_DATE TEXT,
    MAX_DAILY_ALERTS TEXT, MAX_DAILY_FREE_EMAIL_COUNT TEXT, MAX_USER_COUNT TEXT,
    MAX_CAMERA_COUNT TEXT, MAX_DIY_COUNT TEXT, MAX_LIGHT_COUNT TEXT, MAX_PLUG_COUNT TEXT,
    MAX_SENSOR_COUNT TEXT, MAX_WWW_COUNT TEXT);

-- 006 common_xfer: XFER ids.
CREATE TABLE IF NOT EXISTS XFERS (
    xfer_id TEXT, account_id TEXT, last_action_time TEXT, list_id TEXT, description TEXT);

-- 005 soltazo_philips.get_philips_hue_controller_data: SOLTAZO_ADMIN controller records.
CREATE TABLE IF NOT EXISTS AM_CONTROLLERS (
    DESCRIPTION TEXT, CONTROLLER_COUNT TEXT, NAME TEXT, OWNER_ACCT_ID TEXT, CONTROLLER_ID TEXT,
    USER_NAME TEXT, MFG_NAME TEXT, CONTROLLER_TYPE TEXT, CREATE_DATE TEXT);

-- 006 frm_main_sub fun_correct_status: node value history, and the daily counter per node and day.
CREATE TABLE IF NOT EXISTS ied_data (
    account_id TEXT, plant_id TEXT, node_id TEXT, parent_node_id TEXT, time_stamp TEXT,
    data_value TEXT, report TEXT, p_setting TEXT, historian TEXT, note TEXT, create_date TEXT,
    id_key INTEGER PRIMARY KEY AUTOINCREMENT);
CREATE TABLE IF NOT EXISTS ied_daily_counter (
    account_id TEXT, plant_id TEXT, node_id TEXT, counter_date TEXT, counter_value REAL);
