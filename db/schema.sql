-- Schemas of the three MySQL databases that the kit's code names, with the users of its
-- connection strings. Loaded by setup.sh as root over the local socket; safe to load again.

CREATE DATABASE IF NOT EXISTS infinite;
CREATE DATABASE IF NOT EXISTS box_cloud_db;
CREATE DATABASE IF NOT EXISTS sensor_data;

-- 001 (remote commands, event log), 002 (alarm list), 004 (alarm list, alarm log)
CREATE TABLE IF NOT EXISTS infinite.tbl_remote_command (
  id INT AUTO_INCREMENT PRIMARY KEY,
  command VARCHAR(50) NOT NULL,
  status VARCHAR(5) NOT NULL DEFAULT '1'
);
CREATE TABLE IF NOT EXISTS infinite.tbl_system_event_log (
  id INT AUTO_INCREMENT PRIMARY KEY,
  event TEXT,
  date DATE,
  time TIME
);
CREATE TABLE IF NOT EXISTS infinite.tbl_alarm_list (
  id INT AUTO_INCREMENT PRIMARY KEY,
  alarm_code VARCHAR(255) NOT NULL,
  alarm_code_to_queue VARCHAR(50) NOT NULL,
  alarm_string VARCHAR(255)
);
CREATE TABLE IF NOT EXISTS infinite.tbl_alarm (
  id INT AUTO_INCREMENT PRIMARY KEY,
  alarm_code VARCHAR(255),
  alarm TEXT,
  file VARCHAR(255),
  date DATE,
  time TIME,
  data TEXT
);

-- 001 (process-log publishing)
CREATE TABLE IF NOT EXISTS box_cloud_db.tbl_mac_process_logs (
  id INT AUTO_INCREMENT PRIMARY KEY,
  mac_id VARCHAR(100),
  recipe_file_name VARCHAR(255),
  qty_unit VARCHAR(20),
  qty_reject VARCHAR(20),
  cycle_time VARCHAR(20),
  sub_status VARCHAR(100),
  date DATE,
  time TIME
);

-- 004 (Process)
CREATE TABLE IF NOT EXISTS sensor_data.tbl_alarm LIKE infinite.tbl_alarm;

ALTER USER root@localhost IDENTIFIED VIA unix_socket OR mysql_native_password USING PASSWORD('YOUR_PASSWORD');
CREATE USER IF NOT EXISTS 'box_cloud_user'@'localhost' IDENTIFIED BY '<DB_PASSWORD>';
CREATE USER IF NOT EXISTS 'box_cloud_user'@'127.0.0.1' IDENTIFIED BY '<DB_PASSWORD>';
GRANT ALL PRIVILEGES ON box_cloud_db.* TO 'box_cloud_user'@'localhost';
GRANT ALL PRIVILEGES ON box_cloud_db.* TO 'box_cloud_user'@'127.0.0.1';
CREATE USER IF NOT EXISTS 'sensor_user'@'localhost' IDENTIFIED BY 'YOUR_PASSWORD';
CREATE USER IF NOT EXISTS 'sensor_user'@'127.0.0.1' IDENTIFIED BY 'YOUR_PASSWORD';
GRANT ALL PRIVILEGES ON sensor_data.* TO 'sensor_user'@'localhost';
GRANT ALL PRIVILEGES ON sensor_data.* TO 'sensor_user'@'127.0.0.1';
FLUSH PRIVILEGES;
