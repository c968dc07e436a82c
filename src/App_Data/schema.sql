CREATE TABLE IF NOT EXISTS patients (
    hocode varchar(20) NOT NULL,
    pt_no varchar(20) NOT NULL,
    ptc_ptname varchar(200) NOT NULL,
    age integer,
    sex varchar(10),
    PRIMARY KEY (hocode, pt_no)
);

-- One row a step of a patient's visit: OP, LAB, SAMPLE, PHARMACY, DISPENSE, LABRESULT, LABVERIFY, RADBOOK, RADACCEPT.
CREATE TABLE IF NOT EXISTS workflowsteps (
    id serial PRIMARY KEY,
    hocode varchar(20) NOT NULL,
    pt_no varchar(20) NOT NULL,
    type varchar(20) NOT NULL,
    starttime timestamp NOT NULL,
    endtime timestamp,
    FOREIGN KEY (hocode, pt_no) REFERENCES patients (hocode, pt_no)
);

-- One row a discharge: the advice and the time each step after it was done (null while not done).
CREATE TABLE IF NOT EXISTS discharges (
    id serial PRIMARY KEY,
    hocode varchar(20) NOT NULL,
    pt_no varchar(20) NOT NULL,
    advicetime timestamp NOT NULL,
    medicinereturnrequest timestamp,
    medicinereturnfinalised timestamp,
    billgenerated timestamp,
    billreceipt timestamp,
    dischargesummaryfinalised timestamp,
    roomready timestamp,
    FOREIGN KEY (hocode, pt_no) REFERENCES patients (hocode, pt_no)
);
