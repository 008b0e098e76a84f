CREATE TABLE listadostemporal (list1 TEXT, list2 TEXT);
