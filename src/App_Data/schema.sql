-- The records' tables, created by ./site start where they are missing.
CREATE TABLE IF NOT EXISTS hospital (
    mh_code varchar(10) PRIMARY KEY,
    mhc_desc varchar(200) NOT NULL,
    mhc_address varchar(400),
    mhc_phone varchar(50)
);

CREATE TABLE IF NOT EXISTS hospital_settings (
    webimagepath varchar(400),
    defaultunitoftemp char(1)
);

CREATE TABLE IF NOT EXISTS department (
    dep_code varchar(10) PRIMARY KEY,
    dep_name varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS doctor (
    do_code varchar(10) PRIMARY KEY,
    doc_name varchar(100) NOT NULL,
    doc_qual varchar(100),
    dep_code varchar(10) REFERENCES department
);

CREATE TABLE IF NOT EXISTS users (
    us_code varchar(10) PRIMARY KEY,
    us_name varchar(100) NOT NULL,
    usershortname varchar(30)
);

CREATE TABLE IF NOT EXISTS patient_type (
    ptcode varchar(10) PRIMARY KEY,
    ptc_desc varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS patient (
    pt_no bigserial PRIMARY KEY,
    ptc_ptname varchar(100) NOT NULL,
    ptc_sex char(1) NOT NULL,
    ptd_dob timestamp,
    ptn_yearage integer NOT NULL DEFAULT 0,
    ptn_monthage integer NOT NULL DEFAULT 0,
    ptn_dayage integer NOT NULL DEFAULT 0,
    ptc_nationality varchar(50),
    religion varchar(50),
    region varchar(50),
    occupation varchar(50),
    ptdesignation varchar(50),
    marritalstatus varchar(20),
    nextofkin varchar(100),
    kinrelation varchar(50),
    ptc_kincontactno varchar(30),
    ptc_lophone varchar(30),
    ptc_mobile varchar(30),
    ptc_email varchar(100),
    ptc_bloodgroup varchar(10),
    prphone varchar(30),
    refdoctor varchar(100),
    reffrom varchar(100),
    ptc_loadd1 varchar(100),
    ptc_loadd2 varchar(100),
    ptc_loadd3 varchar(100),
    ptc_loadd4 varchar(100),
    ptc_lopin varchar(20),
    ptc_pradd1 varchar(100),
    ptc_pradd2 varchar(100),
    ptc_pradd3 varchar(100),
    ptc_pradd4 varchar(100),
    ptc_pradd5 varchar(100),
    prpin varchar(20),
    ptd_date timestamp,
    ptcode varchar(10) REFERENCES patient_type,
    ptc_type char(1),
    ptc_insurance char(1),
    employeeid varchar(30),
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS visit (
    opn_key bigserial PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    vsd_date timestamp NOT NULL,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    dep_code varchar(10) NOT NULL REFERENCES department
);

CREATE TABLE IF NOT EXISTS admission (
    ip_no varchar(20) PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    admitdate timestamp NOT NULL,
    dischargedate timestamp,
    do_code varchar(10) NOT NULL REFERENCES doctor,
    dep_code varchar(10) NOT NULL REFERENCES department,
    bdc_no varchar(20)
);

CREATE TABLE IF NOT EXISTS vitals (
    vt_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    vtd_date timestamp NOT NULL,
    sbp integer,
    dbp integer,
    pulse integer,
    temperature numeric(4,1),
    respiration integer,
    weight numeric(5,1),
    spo2 integer,
    pco2 numeric(5,1),
    cvp numeric(5,1),
    etco2 numeric(5,1),
    hco3 numeric(5,1),
    ph numeric(4,2),
    fhs integer,
    vtn_hc numeric(5,1),
    vtn_apgar integer,
    vtn_abdomgirth numeric(5,1),
    bowelwash varchar(50)
);

CREATE TABLE IF NOT EXISTS medicine (
    itemcode varchar(20) PRIMARY KEY,
    genericname varchar(100) NOT NULL,
    medicinename varchar(100) NOT NULL,
    strength varchar(50)
);

INSERT INTO hospital (mh_code, mhc_desc, mhc_address, mhc_phone) VALUES ('01', 'General Hospital', 'Main Road', '0000 000000') ON CONFLICT DO NOTHING;
INSERT INTO hospital_settings (webimagepath, defaultunitoftemp) SELECT '', 'C' WHERE NOT EXISTS (SELECT 1 FROM hospital_settings);

CREATE TABLE IF NOT EXISTS pain_assessment (
    pan_slno serial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    pan_cnt integer NOT NULL,
    pad_takendate timestamp NOT NULL,
    pan_painscore integer,
    pad_takentimeintervention timestamp,
    pan_painscoreintervention integer,
    pac_complication varchar(200),
    us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS pain_medicine (
    pan_slno integer NOT NULL REFERENCES pain_assessment,
    itemcode varchar(20) NOT NULL REFERENCES medicine
);

CREATE TABLE IF NOT EXISTS blood_sugar (
    bsc_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    bsc_date timestamp NOT NULL,
    time_type varchar(50),
    blood_sugar numeric,
    urine_keto varchar(20),
    insu_type varchar(50),
    insu_dose numeric,
    us_code varchar(10) REFERENCES users,
    verified_us_code varchar(10) REFERENCES users
);

CREATE TABLE IF NOT EXISTS braden_score (
    br_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    brn_desc varchar(200) NOT NULL,
    brn_score integer
);

CREATE TABLE IF NOT EXISTS braden_intervention (
    nur_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    nur_desc varchar(200) NOT NULL,
    nur_score char(1)
);

CREATE TABLE IF NOT EXISTS braden_turning (
    turn_slno bigserial PRIMARY KEY,
    ip_no varchar(20) NOT NULL REFERENCES admission,
    br_date timestamp NOT NULL,
    br_shift char(1) NOT NULL,
    turndesc varchar(200) NOT NULL,
    turn_2h varchar(20),
    turn_4h varchar(20),
    turn_6h varchar(20),
    turn_8h varchar(20),
    turn_10h varchar(20),
    turn_12h varchar(20)
);

CREATE TABLE IF NOT EXISTS er_physician_assessment (
    pt_no bigint NOT NULL REFERENCES patient,
    opn_key bigint PRIMARY KEY REFERENCES visit,
    erc_examtime varchar(20),
    erc_othcadrisk varchar(200),
    erc_labother varchar(400),
    erc_ecg char(1),
    erc_ecginterpretation varchar(400),
    erc_xray char(1),
    erc_xrayinterpretation varchar(400)
);

CREATE TABLE IF NOT EXISTS er_medicine (
    erm_slno bigserial PRIMARY KEY,
    opn_key bigint NOT NULL REFERENCES visit,
    itemcode varchar(20) NOT NULL REFERENCES medicine,
    dosage varchar(50),
    route varchar(50),
    do_code varchar(10) REFERENCES doctor,
    edittime timestamp,
    checkedby varchar(10) REFERENCES users,
    givenby varchar(10) REFERENCES users,
    giventime timestamp
);

CREATE TABLE IF NOT EXISTS doctor_reference (
    ref_slno bigserial PRIMARY KEY,
    pt_no bigint NOT NULL REFERENCES patient,
    ip_no varchar(20) REFERENCES admission,
    reqdoc_code varchar(10) NOT NULL REFERENCES doctor,
    doctorto_code varchar(10) NOT NULL REFERENCES doctor,
    vreqtodate timestamp NOT NULL,
    visitremarks varchar(2000),
    replyremark varchar(2000),
    reqtype varchar(50),
    visittype varchar(50)
);
