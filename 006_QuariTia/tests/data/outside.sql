-- The outside database of the Enhanced DBI profiles (DSN EDBISample): accounts are looked up
-- (event 4), customers receive the address book (event 5).
CREATE TABLE accounts (acct_no VARCHAR(20) PRIMARY KEY, acct_name VARCHAR(50), acct_status VARCHAR(1));
INSERT INTO accounts VALUES ('A100', 'Acme Supply', 'A'), ('B200', 'Bolt Works', 'H'), ('A101', 'Acme West', 'A');
CREATE TABLE customers (cust_no VARCHAR(30) PRIMARY KEY, cust_name VARCHAR(50), city VARCHAR(50));
-- Test-owned profiles: parts are looked up by number and quantity (event 20), orders receive the
-- address book (event 21).
CREATE TABLE parts (part_no INTEGER PRIMARY KEY, part_name VARCHAR(30), qty INTEGER);
INSERT INTO parts VALUES (7, 'Bracket', 40), (8, 'Hinge', 12);
CREATE TABLE orders (order_no VARCHAR(30) PRIMARY KEY, region VARCHAR(10), company_id INTEGER, due DATE);
