-- Stand-in for the vendor's server: the two tables that src/vars.vb queries, and no licence key.
CREATE DATABASE IF NOT EXISTS app_database;
CREATE USER IF NOT EXISTS 'app_user'@'127.0.0.1' IDENTIFIED BY 'YOUR_PASSWORD';
GRANT ALL ON app_database.* TO 'app_user'@'127.0.0.1';
USE app_database;

CREATE TABLE IF NOT EXISTS messages (
  logiciel VARCHAR(50) NOT NULL,
  message VARCHAR(255) NOT NULL
);

-- controle reads columns by position: 1 the status ("0" active, "1" deactivated), 2 the
-- maintenance date, 12 the processor id.
CREATE TABLE IF NOT EXISTS ProBase (
  id INT AUTO_INCREMENT PRIMARY KEY,
  statut CHAR(1) NOT NULL DEFAULT '0',
  maintenance DATE,
  item VARCHAR(50) NOT NULL,
  auth VARCHAR(100) NOT NULL,
  version VARCHAR(20),
  acces INT NOT NULL DEFAULT 0,
  dateder DATETIME,
  syst VARCHAR(255),
  bit CHAR(2),
  client VARCHAR(100),
  email VARCHAR(100),
  cpu VARCHAR(100)
);
