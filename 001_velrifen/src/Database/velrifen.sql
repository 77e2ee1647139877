CREATE TABLE tbl_parameter (parameter TEXT(255) PRIMARY KEY, pvalue LONGTEXT, comment TEXT(255))
;
CREATE TABLE tbl_log (id COUNTER, sdate DATETIME, styp TEXT(50), stext TEXT(255), stechnical LONGTEXT, qcuser TEXT(255), qcstation TEXT(255), oobject TEXT(255), otype TEXT(255))
;
CREATE TABLE tbl_langlist (isocode TEXT(10), active_data YESNO, active_sys YESNO)
;
CREATE TABLE stbl_translation ([key] TEXT(255), isocode TEXT(10), ttext LONGTEXT)
;
CREATE TABLE stbl_qctypes (qc_type TEXT(50), active YESNO, survey_by_partner YESNO)
;
CREATE TABLE stbl_qctypes_values (qc_type TEXT(50), isocode TEXT(10), parameter TEXT(255), pvalue LONGTEXT, CONSTRAINT pk_qctypes_values PRIMARY KEY (qc_type, isocode, parameter))
;
CREATE TABLE tbl_questions (qID TEXT(50), qText LONGTEXT, qType TEXT(50), qFormat TEXT(50), qStatus TEXT(50))
;
CREATE TABLE tbl_questions_t (qID TEXT(50), isocode TEXT(10), qText LONGTEXT, kText TEXT(255), qStatus TEXT(50))
;
CREATE TABLE tbl_answeroptions (aID TEXT(50), qID TEXT(50), seqno INTEGER, Answertext LONGTEXT)
;
CREATE TABLE tbl_answeroptions_t (aID TEXT(50), isocode TEXT(10), Answertext LONGTEXT)
;
CREATE TABLE tbl_questlistheader (qlID TEXT(50), ql_type TEXT(10), qq_description TEXT(255), qq_Company TEXT(255), qq_Name TEXT(255), qq_Email TEXT(255), qq_Telphone TEXT(255), qq_DateTime TEXT(50), qq_LK TEXT(255), qq_language TEXT(10), qc_type TEXT(50), qc_version TEXT(50), xid TEXT(255), xname TEXT(255))
;
CREATE TABLE tbl_questlistitems (qlID TEXT(50), qID TEXT(50), seqencenumber INTEGER, questionnumber TEXT(50), theme TEXT(255), parent TEXT(255), criteria1 TEXT(255), criteria2 TEXT(255))
;
CREATE TABLE tbl_answerheader (aID TEXT(50), qqID TEXT(50), answerdate DATETIME, sastatus TEXT(50), qq_description TEXT(255), qq_DateTime TEXT(50), qqa_DateTime TEXT(50), qqa_Name TEXT(255), qqa_Email TEXT(255), qqa_Telphone TEXT(255), qqa_Company TEXT(255), qqa_LK TEXT(255), qqa_title TEXT(10))
;
CREATE TABLE tbl_answeritems (aID TEXT(50), qID TEXT(50), seqencenumber INTEGER, answertext LONGTEXT, answstatus TEXT(50))
;
CREATE TABLE tbl_answeritemstatus (answstatus TEXT(50), description TEXT(255), orderseq INTEGER)
;
CREATE TABLE tbl_partners (ID COUNTER, pID TEXT(50), pCompany TEXT(255), pName TEXT(255), pEMail TEXT(255), pTelephone TEXT(255), pStatus TEXT(50), title TEXT(10), isocode TEXT(10))
;
CREATE TABLE tbl_survey (SID TEXT(50), stext TEXT(255), sstatus TEXT(50), sdate_begin DATETIME, sdate_end DATETIME, sqlID TEXT(50), comment TEXT(255))
;
CREATE TABLE tbl_survey_status (sstatus TEXT(50), description TEXT(255), released YESNO, sent YESNO, closed YESNO, inprogress YESNO, orderseq INTEGER)
;
CREATE TABLE tbl_survey_partners (sID TEXT(50), pID TEXT(50), slstatus TEXT(50), QQGUID TEXT(50), comment TEXT(255))
;
CREATE TABLE tbl_survey_partner_status (pstatus TEXT(50), description TEXT(255), color TEXT(50), orderseq INTEGER)
;
INSERT INTO tbl_parameter (parameter, pvalue, comment) VALUES ('MAILSUBJECT', 'Questionnaire {0}', '{0} takes the name of the questionnaire')
;
INSERT INTO tbl_langlist (isocode, active_data, active_sys) VALUES ('en', true, true)
;
INSERT INTO tbl_langlist (isocode, active_data, active_sys) VALUES ('de', true, true)
;
INSERT INTO stbl_qctypes (qc_type, active, survey_by_partner) VALUES ('QUE', true, true)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('OPEN', 'open', 1)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('PENDING', 'pending', 2)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('REQUEST', 'request', 3)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('PASSED', 'passed', 4)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('FAILED', 'failed', 5)
;
INSERT INTO tbl_answeritemstatus (answstatus, description, orderseq) VALUES ('NR', 'not relevant', 6)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('CREATED', 'created', false, false, false, false, 1)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('SENT', 'sent to the partners', true, true, false, true, 2)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('RECEIVED', 'answers received', true, true, false, true, 3)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('PASSED', 'passed', true, true, false, true, 4)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('FAILED', 'failed', true, true, false, true, 5)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('APPROVED', 'all answers assessed', true, true, false, false, 6)
;
INSERT INTO tbl_survey_status (sstatus, description, released, sent, closed, inprogress, orderseq) VALUES ('CLOSED', 'closed', true, true, true, false, 7)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('OPEN', 'in preparation', 'Black', 1)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('CREATED', 'created', 'Gray', 2)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('SENT', 'sent', 'White', 3)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('RECEIVED', 'received', 'Yellow', 4)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('PASSED', 'passed', 'Green', 5)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('FAILED', 'failed', 'Red', 6)
;
INSERT INTO tbl_survey_partner_status (pstatus, description, color, orderseq) VALUES ('CLOSED', 'closed', 'Black', 7)
;
