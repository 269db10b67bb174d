-- Example data for the README's addresses: patient P1001, latest admission IP2002.
INSERT INTO Hospital VALUES ('City General Hospital', '14 Harbour Road', 'Marine Drive', 'Kochi', 'Kerala 682031', '0484 2345678', 'info@citygeneral.example');
INSERT INTO Patient VALUES ('P1001', 'JOHN MATHEW', 'M', '1970-03-14 00:00:00', '22 Park Street', 'Ernakulam', 'Kerala', 'South');
INSERT INTO InPatient VALUES ('IP2001', 'P1001', '2026-11-02 10:15:00', 'W1-03');
INSERT INTO InPatient VALUES ('IP2002', 'P1001', '2026-12-10 09:30:00', 'W2-14');
INSERT INTO LabResult VALUES ('P1001', 'CREAT', 2.4, 'mg/dL', '2026-11-03 08:00:00');
INSERT INTO LabResult VALUES ('P1001', 'CREAT', 1.6, 'mg/dL', '2026-12-11 08:00:00');
INSERT INTO LabResult VALUES ('P1001', 'TBIL', 2.5, 'mg/dL', '2026-12-11 08:00:00');
INSERT INTO LabResult VALUES ('P1001', 'INR', 1.6, NULL, '2026-12-12 07:30:00');
INSERT INTO LabResult VALUES ('P1001', 'NA', 131, 'mmol/L', '2026-12-12 07:30:00');
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2) VALUES ('IP2002', '2026-12-10 10:00:00', 37.2, 88, 18, 128, 84, 97);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2, RBS) VALUES ('IP2002', '2026-12-10 14:00:00', 38.6, 126, 22, 138, 88, 95, 162);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2) VALUES ('IP2002', '2026-12-10 20:00:00', 37.9, 104, 20, 132, 86, 96);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2, PCO2, ETCO2, HCO3, CVP, PH) VALUES ('IP2002', '2026-12-11 06:00:00', 37.4, 92, 18, 124, 80, 98, 40, 35, 24, 8, 7.4);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2, RBS) VALUES ('IP2002', '2026-12-11 12:00:00', 36.9, 84, 16, 120, 78, 98, 140);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Pulse, Respiration, SBP, DBP) VALUES ('IP2002', '2026-12-11 18:00:00', 80, 16, 118, 76);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2) VALUES ('IP2002', '2026-12-12 08:00:00', 36.8, 78, 16, 116, 74, 99);
INSERT INTO IPVitalSigns (IP_NO, VTD_DATE, Temperature, Pulse, Respiration, SBP, DBP, SPO2) VALUES ('IP2001', '2026-11-02 12:00:00', 37.0, 82, 17, 122, 80, 98);
