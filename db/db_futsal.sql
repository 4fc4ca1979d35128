-- The futsal booking windows' database
CREATE DATABASE IF NOT EXISTS db_futsal;
USE db_futsal;

CREATE TABLE IF NOT EXISTS user_login (
    id INT AUTO_INCREMENT PRIMARY KEY
);

CREATE TABLE IF NOT EXISTS pemesanan (
    id_pemesanan INT AUTO_INCREMENT PRIMARY KEY,
    id_user INT,
    nama VARCHAR(100),
    no_telepon VARCHAR(15),
    tanggal DATE,
    jam_mulai TIME,
    jam_selesai TIME,
    lapangan INT,
    total_harga DECIMAL(12, 2),
    status VARCHAR(20)
);
