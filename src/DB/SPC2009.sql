-- SPC2009 database: schema and reference data (makes blank2009.mdb and working2009.mdb)
CREATE TABLE Messages (ID INTEGER PRIMARY KEY, Code TEXT, Message TEXT);
INSERT INTO Messages VALUES (1,'DatabaseVersion','9.0.1'),(5,'DefaultUtility','0'),(6,'DefaultProgramType','0'),(7,'DefaultIncentiveProgram','0'),
(8,'ScreenPlacement',''),(9,'DoNotAskStartupQuestions','False'),(10,'Restarting','False'),(11,'InstanceId','');
CREATE TABLE Utility (ID INTEGER PRIMARY KEY, Name TEXT, FullName TEXT, URL TEXT);
INSERT INTO Utility VALUES (1,'JALNORIA','Jalnoria Utility Company','http://www.example.com/jalnoria'),
(2,'ALMELOR','Almelor Utility Company','http://www.example.com/almelor'),(3,'BELRAVEL','Belravel Utility Company','http://www.example.com/belravel');
CREATE TABLE ProgramType (ID INTEGER PRIMARY KEY, UtilityID INTEGER, FullName TEXT);
INSERT INTO ProgramType VALUES (1,1,'Jalnoria SPC'),(2,2,'Almelor SPC'),(3,3,'Belravel SPC'),(4,3,'Belravel Institutional'),
(5,3,'Belravel Community');
CREATE TABLE IncentiveProgram (ID INTEGER PRIMARY KEY, Name TEXT, Type TEXT, Category TEXT);
INSERT INTO IncentiveProgram VALUES (1,'Jalnoria SPC','SPC','Jalnoria SPC'),(2,'Almelor SPC','SPC','Almelor SPC'),
(3,'Belravel SPC','SPC','Belravel SPC');
INSERT INTO IncentiveProgram VALUES (4,'CCC','INSTITUTIONAL','Institutional'),(5,'CDCR','INSTITUTIONAL','Institutional'),
(6,'Los Angeles County','INSTITUTIONAL','Institutional'),(7,'Riverside County','INSTITUTIONAL','Institutional'),
(8,'San Bernardino County','INSTITUTIONAL','Institutional'),(9,'State of California','INSTITUTIONAL','Institutional'),
(10,'UC/CSU','INSTITUTIONAL','Institutional'),(115,'Private Colleges','INSTITUTIONAL','Institutional');
INSERT INTO IncentiveProgram VALUES (11,'Beaumont','COMMUNITY','Community'),(13,'Brea','COMMUNITY','Community'),(15,'Corona','COMMUNITY','Community'),
(17,'Irvine','COMMUNITY','Community'),(18,'Moreno Valley','COMMUNITY','Community'),(19,'San Bernardino','COMMUNITY','Community'),
(20,'Santa Clarita','COMMUNITY','Community'),(21,'Santa Monica','COMMUNITY','Community'),(22,'Palm Springs','COMMUNITY','Community'),
(23,'Cathedral City','COMMUNITY','Community'),(24,'Rancho Mirage','COMMUNITY','Community'),(25,'Blythe','COMMUNITY','Community'),
(26,'Palm Desert','COMMUNITY','Community'),(27,'Desert Hot Springs','COMMUNITY','Community'),(28,'La Quinta','COMMUNITY','Community'),
(29,'Bermuda Dunes','COMMUNITY','Community'),(30,'Whitewater','COMMUNITY','Community'),(31,'Thousand Palms','COMMUNITY','Community'),
(32,'Indian Wells','COMMUNITY','Community'),(34,'Mammoth Lakes','COMMUNITY','Community'),(35,'City of Bishop','COMMUNITY','Community'),
(36,'Inyo County','COMMUNITY','Community'),(37,'County of Kern','COMMUNITY','Community'),(38,'California City','COMMUNITY','Community'),
(39,'Delano','COMMUNITY','Community'),(40,'McFarland','COMMUNITY','Community'),(42,'Tehachapi','COMMUNITY','Community'),
(43,'Long Beach','COMMUNITY','Community'),(44,'Huntington Beach','COMMUNITY','Community'),(45,'Costa Mesa','COMMUNITY','Community'),
(46,'Fountain Valley','COMMUNITY','Community'),(47,'Westminster','COMMUNITY','Community'),(48,'Ridgecrest','COMMUNITY','Community'),
(50,'Alhambra','COMMUNITY','Community'),(51,'Arcadia','COMMUNITY','Community'),(52,'Baldwin Park','COMMUNITY','Community'),
(53,'Bradbury','COMMUNITY','Community'),(54,'Claremont','COMMUNITY','Community'),(55,'Covina','COMMUNITY','Community'),
(56,'Diamond Bar','COMMUNITY','Community'),(57,'Duarte','COMMUNITY','Community'),(58,'El Monte','COMMUNITY','Community'),
(59,'Glendora','COMMUNITY','Community'),(60,'City of Industry','COMMUNITY','Community'),(61,'Irwindale','COMMUNITY','Community'),
(62,'La Canada Flintridge','COMMUNITY','Community'),(63,'La Puente','COMMUNITY','Community'),(64,'La Verne','COMMUNITY','Community'),
(65,'Monrovia','COMMUNITY','Community'),(66,'Montebello','COMMUNITY','Community'),(67,'Monterey Park','COMMUNITY','Community'),
(68,'Pomona','COMMUNITY','Community'),(69,'Rosemead','COMMUNITY','Community'),(70,'San Dimas','COMMUNITY','Community'),
(71,'San Gabriel','COMMUNITY','Community'),(72,'San Marino','COMMUNITY','Community'),(73,'Sierra Madre','COMMUNITY','Community'),
(74,'South El Monte','COMMUNITY','Community'),(75,'South Pasadena','COMMUNITY','Community'),(76,'Temple City','COMMUNITY','Community'),
(77,'Walnut','COMMUNITY','Community'),(78,'Santa Ana','COMMUNITY','Community'),(79,'Santa Barbara County','COMMUNITY','Community'),
(80,'Carpinteria','COMMUNITY','Community'),(81,'Goleta','COMMUNITY','Community'),(82,'Santa Barbara','COMMUNITY','Community'),
(83,'Simi Valley','COMMUNITY','Community'),(85,'Carson','COMMUNITY','Community'),(86,'El Segundo','COMMUNITY','Community'),
(87,'Gardena','COMMUNITY','Community'),(88,'Hawthorne','COMMUNITY','Community'),(89,'Hermosa Beach','COMMUNITY','Community'),
(90,'Inglewood','COMMUNITY','Community'),(91,'Lawndale','COMMUNITY','Community'),(92,'Lomita','COMMUNITY','Community'),
(93,'Manhattan Beach','COMMUNITY','Community'),(94,'Palos Verdes Estates','COMMUNITY','Community'),(95,'Rancho Palos Verdes','COMMUNITY','Community'),
(96,'Redondo Beach','COMMUNITY','Community'),(97,'Rolling Hills','COMMUNITY','Community'),(98,'Rolling Hills Estates','COMMUNITY','Community'),
(99,'Torrance','COMMUNITY','Community'),(100,'South Gate','COMMUNITY','Community'),(102,'Camarillo','COMMUNITY','Community'),
(103,'Fillmore','COMMUNITY','Community'),(104,'Moorpark','COMMUNITY','Community'),(105,'Ojai','COMMUNITY','Community'),
(106,'Oxnard','COMMUNITY','Community'),(107,'Port Hueneme','COMMUNITY','Community'),(108,'Santa Paula','COMMUNITY','Community'),
(109,'Thousand Oaks','COMMUNITY','Community'),(110,'Ventura','COMMUNITY','Community'),(111,'Ventura County','COMMUNITY','Community'),
(112,'Tulare County','COMMUNITY','Community'),(113,'Visalia','COMMUNITY','Community'),(116,'Mono County','COMMUNITY','Community'),
(117,'Azusa','COMMUNITY','Community'),(118,'West Covina','COMMUNITY','Community'),(119,'Exeter','COMMUNITY','Community'),
(120,'Farmersville','COMMUNITY','Community'),(121,'Hanford','COMMUNITY','Community'),(122,'Lindsay','COMMUNITY','Community'),
(123,'Porterville','COMMUNITY','Community'),(124,'Tulare','COMMUNITY','Community'),(125,'Woodlake','COMMUNITY','Community'),
(126,'Redlands','COMMUNITY','Community');
CREATE TABLE IncentiveRates (ID INTEGER PRIMARY KEY, IncentiveProgramID INTEGER, ProgramTypeID INTEGER, EndUseTypeID INTEGER, Incentive REAL, IncentiveAdder REAL);
INSERT INTO IncentiveRates VALUES (1,1,1,1,0.05,0),(2,1,1,2,0.09,0),(3,1,1,3,1.00,0),(4,1,1,4,0.08,0),(5,1,1,5,0.05,0),(6,1,1,6,0.09,0),
(7,1,1,7,0.08,0),(8,1,1,8,1.00,0),(9,2,2,1,0.05,0),(10,2,2,2,0.09,0),(11,2,2,3,1.00,0),(12,2,2,4,0.08,0),(13,2,2,5,0.05,0),(14,2,2,6,0.09,0),
(15,2,2,7,0.08,0),(16,2,2,8,1.00,0),(17,3,3,1,0.05,0),(18,3,3,2,0.09,0),(19,3,3,3,1.00,0),(20,3,3,4,0.08,0),(21,3,3,5,0.05,0),(22,3,3,6,0.09,0),
(23,3,3,7,0.08,0),(24,3,3,8,1.00,0);
CREATE TABLE EndUseType (ID INTEGER PRIMARY KEY, Description TEXT);
INSERT INTO EndUseType VALUES (0,'Unknown'),(1,'Lighting'),(2,'HVAC I'),(3,'Gas'),(4,'Other'),(5,'Peak Lighting'),(6,'HVAC II'),
(7,'Market Transformation Electric'),(8,'Market Transformation Gas');
CREATE TABLE MeasureType (ID INTEGER PRIMARY KEY, Name TEXT, EndUseID INTEGER, AllowCalculated BOOLEAN, AllowItemized BOOLEAN, AllowIncreasedLoad BOOLEAN, AllowNewInstall BOOLEAN, SortOrder INTEGER);
INSERT INTO MeasureType VALUES (0,'General',4,0,0,0,0,100),(1,'Lighting',1,1,1,1,1,1),(2,'HVAC',2,1,1,1,1,2),(3,'VSD',4,1,1,1,1,3),
(4,'Boiler',3,1,1,1,1,4),(5,'Process VSD',4,1,0,1,1,5),(6,'Injection Molding',4,1,1,1,1,6),(7,'Motor',4,1,1,0,1,7),(8,'Air Compressor',4,1,1,1,1,8),
(9,'Economizer Cycle',6,1,1,0,1,9),(10,'Dairy Pump',4,1,1,0,0,10),(11,'Lighting Control',1,1,1,0,1,11),(12,'Cool Roof',6,1,1,0,1,12),
(13,'Commercial Food Service Equipment',4,0,1,0,1,13),(14,'Walk-In Refrigeration',4,1,1,0,1,14),(15,'Agriculture',4,1,0,1,1,15),
(16,'Chiller VSD',2,1,1,0,1,16),(17,'Demand Control Ventilation',6,1,1,0,1,17),(18,'Garage CO Sensor',6,1,1,0,1,18),(19,'Wet Cleaning',4,0,1,0,1,19),
(20,'Pulse Cooling',4,0,1,0,1,20),(21,'Drip Irrigation',4,0,1,0,1,21),(22,'Pump Off Control',4,1,1,0,0,22),(23,'Wastewater Retrofit',4,1,0,1,0,23),
(24,'Thermal Oxidizer',3,1,0,1,1,24),(25,'Other HVAC',2,1,0,1,1,97),(26,'Plug Load Sensor',4,0,1,0,1,26),(27,'Process Chiller',2,1,0,1,1,27),
(28,'Refrigerated Tank',4,0,1,0,1,28),(29,'Cooling Tower VSD',2,1,1,0,1,29),(30,'Rapid Close Doors',4,0,1,0,1,30),
(31,'Belravel Peak Lighting',5,0,1,0,0,31),(32,'Jalnoria Demand Response',4,1,0,0,0,32),(33,'Other Natural Gas',3,1,0,1,1,98),
(34,'Other',4,1,0,1,1,99),(35,'Steam Trap',3,1,1,0,0,35),(36,'Low SHGC Windows',6,1,1,0,1,36),(37,'Pumping System',4,1,1,1,1,37),
(38,'Integral Ballast CMH Lamp',1,0,1,0,0,38),(39,'Retrofit T5 Lighting',1,0,1,0,0,39),(40,'ECM Condensor Fan',4,0,1,0,1,40),
(41,'High Efficiency Pool Heater',3,0,1,0,1,41),(42,'Commercial Laundry',3,0,1,0,1,42),(43,'Cool Roof (Engage)',6,1,0,0,1,43),
(44,'HVAC (Engage)',2,1,0,0,1,44),(45,'HVAC Split WSHP (Engage)',2,1,0,0,1,45),(46,'Economizer Cycle (Engage)',6,1,0,0,1,46),
(47,'Low SHGC Windows (Engage)',6,1,0,0,1,47),(48,'Cooling Tower VSD (Engage)',2,1,0,0,1,48),(49,'HVAC VSD (Engage)',6,1,0,0,1,49),
(50,'VAV Retrofit (Engage)',6,1,0,0,1,50),(51,'HVAC Split AC (Engage)',2,1,0,0,1,51),(52,'HVAC Split HP (Engage)',2,1,0,0,1,52),
(53,'Fan System',6,1,1,1,1,53);
CREATE TABLE Measure (ID INTEGER PRIMARY KEY, Name TEXT, MeasureTypeID INTEGER, CalcMethod INTEGER, ProgramTypeID INTEGER, IncentiveProgramID INTEGER,SavedKWh REAL, SavedKW REAL, SavedTherms REAL, Cost REAL, Incentive REAL);
CREATE TABLE ProjectMeasure (ProjectID INTEGER, MeasureID INTEGER);
CREATE TABLE Project (ID INTEGER PRIMARY KEY, Name TEXT, ElectricRate REAL, ProgramTypeID INTEGER, IncentiveProgramID INTEGER, SepProject TEXT);
CREATE TABLE Sponsor (ID INTEGER PRIMARY KEY, Name TEXT);
CREATE TABLE GeneralMeasure (ID INTEGER PRIMARY KEY, EndUseID INTEGER, LoadUnits INTEGER);
CREATE TABLE BoilerDetail (ID INTEGER PRIMARY KEY, Application INTEGER, OutputBtuP REAL, NumOfBoilerP INTEGER, BuildingSize INTEGER);
CREATE TABLE Forms (ID INTEGER PRIMARY KEY, Name TEXT);
CREATE TABLE StepByStep (ID INTEGER PRIMARY KEY, FormID INTEGER, Name TEXT, Description TEXT, Required BOOLEAN);
CREATE TABLE States (ID INTEGER PRIMARY KEY, Abbreviation TEXT, Name TEXT);
INSERT INTO States (Abbreviation, Name) VALUES ('AL','Alabama'),('AK','Alaska'),('AZ','Arizona'),('AR','Arkansas'),('CA','California'),
('CO','Colorado'),('CT','Connecticut'),('DE','Delaware'),('DC','District of Columbia'),('FL','Florida'),('GA','Georgia'),('HI','Hawaii'),
('ID','Idaho'),('IL','Illinois'),('IN','Indiana'),('IA','Iowa'),('KS','Kansas'),('KY','Kentucky'),('LA','Louisiana'),('ME','Maine'),('MD','Maryland'),
('MA','Massachusetts'),('MI','Michigan'),('MN','Minnesota'),('MS','Mississippi'),('MO','Missouri'),('MT','Montana'),('NE','Nebraska'),('NV','Nevada'),
('NH','New Hampshire'),('NJ','New Jersey'),('NM','New Mexico'),('NY','New York'),('NC','North Carolina'),('ND','North Dakota'),('OH','Ohio'),
('OK','Oklahoma'),('OR','Oregon'),('PA','Pennsylvania'),('RI','Rhode Island'),('SC','South Carolina'),('SD','South Dakota'),('TN','Tennessee'),
('TX','Texas'),('UT','Utah'),('VT','Vermont'),('VA','Virginia'),('WA','Washington'),('WV','West Virginia'),('WI','Wisconsin'),('WY','Wyoming');
CREATE TABLE WeatherZone (ID INTEGER PRIMARY KEY, Name TEXT);
INSERT INTO WeatherZone (ID, Name) VALUES (1,'Climate Zone 1'),(2,'Climate Zone 2'),(3,'Climate Zone 3'),(4,'Climate Zone 4'),(5,'Climate Zone 5'),
(6,'Climate Zone 6'),(7,'Climate Zone 7'),(8,'Climate Zone 8'),(9,'Climate Zone 9'),(10,'Climate Zone 10'),(11,'Climate Zone 11'),
(12,'Climate Zone 12'),(13,'Climate Zone 13'),(14,'Climate Zone 14'),(15,'Climate Zone 15'),(16,'Climate Zone 16');
CREATE TABLE BuildingType (ID INTEGER PRIMARY KEY, Name TEXT);
INSERT INTO BuildingType VALUES (1,'Office'),(2,'Retail'),(3,'School'),(4,'Custom');
CREATE TABLE BuildingDef (ID INTEGER PRIMARY KEY, Name TEXT, BldgType INTEGER);
INSERT INTO BuildingDef VALUES (1,'Small Office',1),(2,'Large Office',1),(3,'Retail Store',2),(4,'Primary School',3),(5,'Warehouse',4);
CREATE TABLE BuildingTypeCS (ID INTEGER PRIMARY KEY, Name TEXT, MeasureType TEXT);
INSERT INTO BuildingTypeCS VALUES (1,'Office','1,2,3'),(2,'Retail','1,2'),(3,'School','1,3');
CREATE TABLE LightingTableCS (ID INTEGER PRIMARY KEY, Description TEXT, A INTEGER, B INTEGER, C INTEGER);
INSERT INTO LightingTableCS VALUES (1,'T8 Fluorescent Fixture',1,1,1),(2,'Compact Fluorescent Lamp',1,1,0),(3,'Occupancy Sensor',1,0,1),
(4,'Metal Halide Fixture',0,1,0);
CREATE TABLE HVACDescriptionCS (ID INTEGER PRIMARY KEY, Description TEXT, A INTEGER, B INTEGER, C INTEGER);
INSERT INTO HVACDescriptionCS VALUES (1,'Packaged Air Conditioner',1,1,1),(2,'Split System Heat Pump',1,0,1),(3,'Water Cooled Chiller',1,0,0);
CREATE TABLE VSDDescriptionCS (ID INTEGER PRIMARY KEY, Description TEXT, A INTEGER, B INTEGER, C INTEGER);
INSERT INTO VSDDescriptionCS VALUES (1,'Supply Fan VSD',1,1,1),(2,'Chilled Water Pump VSD',1,0,1),(3,'Cooling Tower Fan VSD',1,0,0);
CREATE TABLE CoolType (ID INTEGER PRIMARY KEY, Name TEXT);
INSERT INTO CoolType VALUES (1,'Air Cooled'),(2,'Water Cooled'),(3,'Evaporatively Cooled');
CREATE TABLE CoolSystemType (ID INTEGER PRIMARY KEY, Name TEXT, SortOrder INTEGER, MeasureIDVSD INTEGER, MeasureIDEconomizer INTEGER, HasCoolingTower BOOLEAN);
INSERT INTO CoolSystemType VALUES (1,'Packaged Single Zone',2,-1,0,0),(2,'Split System',3,-1,1,0),(3,'Water Source Heat Pump',5,-1,-1,1),
(21,'Air Cooled Reciprocating Chiller',6,0,-1,0),(22,'Water Cooled Centrifugal Chiller',7,1,-1,1),(23,'Water Cooled Screw Chiller',8,2,-1,1),
(47,'Variable Air Volume',1,-1,2,0),(48,'Absorption Chiller',4,-1,-1,1);
CREATE TABLE EngageLowSHGCWindows (ID INTEGER PRIMARY KEY, BuildingID INTEGER, Description TEXT);
INSERT INTO EngageLowSHGCWindows VALUES (1,1,'Packaged AC with Gas Heat'),(2,1,'Packaged Heat Pump'),(3,2,'Chiller with Boiler'),
(4,2,'Packaged AC with Gas Heat');
CREATE TABLE EconoCycleDef (ID INTEGER PRIMARY KEY, Description TEXT);
INSERT INTO EconoCycleDef VALUES (0,'None'),(1,'Integrated'),(2,'Nonintegrated');
CREATE TABLE PrescribedMeasureInformation (ID INTEGER PRIMARY KEY, MeasureTypeID INTEGER, AllowJALNORIA BOOLEAN, AllowBELRAVEL BOOLEAN, AllowALMELOR BOOLEAN);
INSERT INTO PrescribedMeasureInformation VALUES (1,1,1,1,1),(2,11,1,1,0),(3,38,0,1,1),(4,39,1,1,0),(5,2,0,1,1),(6,9,1,0,1),(7,14,0,1,0),(8,35,1,0,1),
(9,13,1,1,1),(10,31,0,1,0);
