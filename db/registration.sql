-- The tables and columns of the database `registration` that frmMain reads and writes.
CREATE DATABASE IF NOT EXISTS registration;
USE registration;

CREATE TABLE IF NOT EXISTS EventDetails (
    ed_ID INT AUTO_INCREMENT PRIMARY KEY,
    ed_EventDate DATE NOT NULL
);

CREATE TABLE IF NOT EXISTS RealTimeTimes (
    t_RunningNumber VARCHAR(10) NOT NULL,
    t_EventDate DATE NOT NULL,
    t_RunComplete INT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS RealTime (
    rt_CarNumber VARCHAR(10) NOT NULL,
    rt_split CHAR(1) NOT NULL,
    rt_SplitTime VARCHAR(10) NOT NULL,
    rt_RunNo INT NOT NULL,
    rt_EventDate DATE NOT NULL
);
