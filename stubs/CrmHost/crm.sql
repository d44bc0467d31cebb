-- Stand-in for the CRM server's database: the metadata tables the host reads (tables, fields,
-- screens, lists, captions), the two core entities Company and Person with their summary views,
-- and the caption families that describe them. Records are put here by a test or a user.
CREATE TABLE custom_tables (bord_tableid INTEGER PRIMARY KEY, bord_name TEXT, bord_caption TEXT, bord_prefix TEXT,
  bord_idfield TEXT, bord_primary INTEGER, bord_key INTEGER, bord_viewaction INTEGER, bord_userfield TEXT,
  bord_channelfield TEXT, bord_companyfield TEXT, bord_personfield TEXT, bord_descriptionfield TEXT,
  bord_entitykind TEXT, bord_viewfilename TEXT, bord_viewmethod TEXT);
CREATE TABLE custom_edits (colp_colpropsid INTEGER PRIMARY KEY, colp_colname TEXT, colp_entrytype INTEGER,
  colp_lookupfamily TEXT, colp_searchentity TEXT, colp_searchtable TEXT, colp_searchidfield TEXT, colp_viewfield TEXT,
  colp_size INTEGER, colp_maxlength INTEGER);
CREATE TABLE custom_screenobjects (cobj_name TEXT, cobj_type TEXT, cobj_entityname TEXT, cobj_targettable TEXT);
CREATE TABLE custom_screens (seap_searchboxname TEXT, seap_colname TEXT, seap_order INTEGER, seap_newline INTEGER,
  seap_required INTEGER, seap_readonly INTEGER);
CREATE TABLE custom_lists (grip_gridname TEXT, grip_colname TEXT, grip_order INTEGER, grip_customaction TEXT,
  grip_customfunction TEXT, grip_customidfield TEXT);
CREATE TABLE custom_captions (capt_captionid INTEGER PRIMARY KEY, capt_family TEXT, capt_code TEXT, capt_us TEXT,
  capt_order INTEGER, capt_deleted INTEGER);

CREATE TABLE Company (comp_companyid INTEGER PRIMARY KEY, comp_name TEXT, comp_website TEXT, comp_deleted INTEGER);
CREATE TABLE Person (pers_personid INTEGER PRIMARY KEY, pers_firstname TEXT, pers_lastname TEXT, pers_companyid INTEGER,
  pers_deleted INTEGER);
CREATE VIEW vSummaryCompany AS SELECT * FROM Company WHERE comp_deleted IS NULL;
CREATE VIEW vSummaryPerson AS SELECT * FROM Person WHERE pers_deleted IS NULL;

INSERT INTO custom_tables (bord_name, bord_caption, bord_prefix, bord_idfield, bord_primary, bord_key, bord_viewaction,
  bord_companyfield, bord_personfield, bord_descriptionfield) VALUES
  ('Company', 'Company', 'comp', 'comp_companyid', 1, 1, 200, 'comp_companyid', '', 'comp_name'),
  ('Person', 'Person', 'pers', 'pers_personid', 1, 2, 220, 'pers_companyid', 'pers_personid', 'pers_lastname'),
  ('custom_captions', 'Captions', 'capt', 'capt_captionid', 0, 0, 0, '', '', '');

INSERT INTO custom_captions (capt_family, capt_code, capt_us, capt_order) VALUES
  ('SS_Entities', 'Company', 'Company', 1), ('SS_Entities', 'Person', 'Person', 2),
  ('SS_ViewFields', 'Company', 'comp_name', 1), ('SS_ViewFields', 'Person', 'pers_lastname', 2),
  ('ColNames', 'comp_name', 'Company Name', 0), ('ColNames', 'pers_firstname', 'First Name', 0),
  ('ColNames', 'pers_lastname', 'Last Name', 0),
  ('ECompany', 'Name', 'Company', 0), ('ECompany', 'RecordsFound', 'Companies', 0),
  ('EPerson', 'Name', 'Person', 0), ('EPerson', 'RecordsFound', 'People', 0),
  ('WebPicker', 'For', 'For', 0), ('GenCaptions', 'ErrorValidation', 'Please correct the highlighted entries', 0),
  ('Errors', 'ErrorValidation', 'Please correct the highlighted entries', 0),
  ('Button', 'Save', 'Save', 0), ('Button', 'Cancel', 'Cancel', 0);
