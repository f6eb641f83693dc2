CREATE TABLE candidate (c_id INTEGER PRIMARY KEY, c_name TEXT, deleted INTEGER DEFAULT 0);
CREATE TABLE voter_master (voter_id INTEGER PRIMARY KEY, voted INTEGER DEFAULT 0);
CREATE TABLE vote_master (voter_id INTEGER, c_id INTEGER);
