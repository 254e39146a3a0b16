-- The database and user that the 001_LorsaTroServer example and tests reach through the service stand-in.
CREATE DATABASE IF NOT EXISTS lorsatro_demo;
CREATE USER IF NOT EXISTS 'lorsatro'@'localhost' IDENTIFIED BY 'lorsatro';
CREATE USER IF NOT EXISTS 'lorsatro'@'127.0.0.1' IDENTIFIED BY 'lorsatro';
GRANT ALL ON lorsatro_demo.* TO 'lorsatro'@'localhost', 'lorsatro'@'127.0.0.1';
