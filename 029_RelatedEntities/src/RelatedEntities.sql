-- Install script of the related-entities extension for the CRM database: its two tables, the views
-- that show each link and relationship from both ends (the reverse rows carry negative ids), and the
-- fields, screens, lists and captions its pages use.
CREATE TABLE RelatedEntityLinks (renl_relatedentitylinkid INTEGER PRIMARY KEY, renl_type TEXT, renl_entity1 TEXT,
  renl_entity2 TEXT, renl_relationship TEXT, renl_reciprocal TEXT, renl_description TEXT, renl_color TEXT,
  renl_deleted INTEGER);
CREATE TABLE RelatedEntityData (rend_relatedentitydataid INTEGER PRIMARY KEY, rend_relatedentitylinkid INTEGER,
  rend_entity1id INTEGER, rend_entity2id INTEGER, rend_notes TEXT, rend_deleted INTEGER);

CREATE VIEW vSelectRelatedEntityLinks AS
  SELECT renl_relatedentitylinkid, renl_type, renl_entity1, renl_entity2, renl_relationship, renl_reciprocal,
    renl_color, renl_description, capt_us AS renl_name
  FROM RelatedEntityLinks LEFT JOIN custom_captions ON capt_family = 'RelatedEntityLink' AND capt_code = renl_relationship
  WHERE renl_deleted IS NULL
  UNION ALL
  SELECT -renl_relatedentitylinkid, CASE renl_type WHEN 'parent' THEN 'child' WHEN 'child' THEN 'parent' ELSE renl_type END,
    renl_entity2, renl_entity1, renl_reciprocal, renl_relationship, renl_color, renl_description, capt_us
  FROM RelatedEntityLinks LEFT JOIN custom_captions ON capt_family = 'RelatedEntityLink' AND capt_code = renl_reciprocal
  WHERE renl_deleted IS NULL;

CREATE VIEW vListRelatedEntityData AS
  SELECT rend_relatedentitydataid, renl_relatedentitylinkid, rend_entity1id, rend_entity2id, rend_notes, rend_deleted,
    renl_type, renl_entity1, renl_entity2, renl_relationship, renl_reciprocal, renl_description, renl_color
  FROM RelatedEntityData JOIN RelatedEntityLinks ON renl_relatedentitylinkid = rend_relatedentitylinkid
  WHERE rend_deleted IS NULL AND renl_deleted IS NULL
  UNION ALL
  SELECT -rend_relatedentitydataid, -renl_relatedentitylinkid, rend_entity2id, rend_entity1id, rend_notes, rend_deleted,
    CASE renl_type WHEN 'parent' THEN 'child' WHEN 'child' THEN 'parent' ELSE renl_type END,
    renl_entity2, renl_entity1, renl_reciprocal, renl_relationship, renl_description, renl_color
  FROM RelatedEntityData JOIN RelatedEntityLinks ON renl_relatedentitylinkid = rend_relatedentitylinkid
  WHERE rend_deleted IS NULL AND renl_deleted IS NULL;

INSERT INTO custom_tables (bord_name, bord_caption, bord_prefix, bord_idfield, bord_primary, bord_key, bord_viewaction) VALUES
  ('RelatedEntityLinks', 'Related Entity Links', 'renl', 'renl_relatedentitylinkid', 0, 0, 0),
  ('RelatedEntityData', 'Relationships', 'rend', 'rend_relatedentitydataid', 0, 0, 0);

INSERT INTO custom_edits (colp_colname, colp_entrytype, colp_lookupfamily, colp_searchentity, colp_searchtable,
  colp_searchidfield, colp_viewfield, colp_size, colp_maxlength) VALUES
  ('renl_relatedentitylinkid', 31, NULL, NULL, NULL, NULL, NULL, 0, 0),
  ('renl_type', 21, NULL, NULL, NULL, NULL, NULL, 0, 0),
  ('renl_entity1', 21, 'RelatedEntities', NULL, NULL, NULL, NULL, 0, 0),
  ('renl_entity2', 21, 'RelatedEntities', NULL, NULL, NULL, NULL, 0, 0),
  ('renl_relationship', 10, 'RelatedEntityLink', NULL, NULL, NULL, NULL, 30, 40),
  ('renl_reciprocal', 10, 'RelatedEntityLink', NULL, NULL, NULL, NULL, 30, 40),
  ('renl_description', 11, NULL, NULL, NULL, NULL, NULL, 0, 0),
  ('renl_color', 21, NULL, NULL, NULL, NULL, NULL, 0, 0),
  ('rend_type', 21, NULL, NULL, NULL, NULL, NULL, 0, 0),
  ('rend_relatedentitylinkid', 56, NULL, NULL, 'vSelectRelatedEntityLinks', 'renl_relatedentitylinkid', 'renl_name', 0, 0),
  ('rend_notes', 10, NULL, NULL, NULL, NULL, NULL, 60, 200);

INSERT INTO custom_screenobjects (cobj_name, cobj_type, cobj_entityname, cobj_targettable) VALUES
  ('RelatedEntityLinkEntry', 'Screen', 'RelatedEntityLinks', NULL),
  ('RelatedEntityLinksFilterBox', 'Screen', 'RelatedEntityLinks', NULL),
  ('RelatedEntityDataEntry', 'Screen', 'RelatedEntityData', NULL),
  ('RelatedEntityDataEntry2', 'Screen', 'RelatedEntityData', NULL),
  ('RelatedEntityLinksList', 'List', 'RelatedEntityLinks', 'RelatedEntityLinks'),
  ('MaintenanceList', 'List', 'RelatedEntityData', 'vListRelatedEntityData'),
  ('EntityList', 'List', 'RelatedEntityData', 'vListRelatedEntityData');

INSERT INTO custom_screens (seap_searchboxname, seap_colname, seap_order, seap_newline, seap_required, seap_readonly) VALUES
  ('RelatedEntityLinkEntry', 'renl_relatedentitylinkid', 1, 0, 0, 1),
  ('RelatedEntityLinkEntry', 'renl_type', 2, 0, 1, 0),
  ('RelatedEntityLinkEntry', 'renl_entity1', 3, 1, 1, 0),
  ('RelatedEntityLinkEntry', 'renl_entity2', 4, 0, 1, 0),
  ('RelatedEntityLinkEntry', 'renl_relationship', 5, 1, 1, 0),
  ('RelatedEntityLinkEntry', 'renl_reciprocal', 6, 0, 1, 0),
  ('RelatedEntityLinkEntry', 'renl_description', 7, 1, 0, 0),
  ('RelatedEntityLinkEntry', 'renl_color', 8, 1, 0, 0),
  ('RelatedEntityLinksFilterBox', 'renl_type', 1, 1, 0, 0),
  ('RelatedEntityLinksFilterBox', 'renl_entity1', 2, 1, 0, 0),
  ('RelatedEntityDataEntry', 'rend_type', 1, 0, 1, 0),
  ('RelatedEntityDataEntry', 'rend_relatedentitylinkid', 2, 1, 1, 0),
  ('RelatedEntityDataEntry2', 'rend_type', 1, 0, 0, 0);

INSERT INTO custom_lists (grip_gridname, grip_colname, grip_order, grip_customaction, grip_customfunction, grip_customidfield) VALUES
  ('RelatedEntityLinksList', 'renl_relationship', 1, 'RelatedEntities.dll', 'RunREALinkView', 'renl_relatedentitylinkid'),
  ('RelatedEntityLinksList', 'renl_reciprocal', 2, NULL, NULL, NULL),
  ('RelatedEntityLinksList', 'renl_type', 3, NULL, NULL, NULL),
  ('RelatedEntityLinksList', 'renl_entity1', 4, NULL, NULL, NULL),
  ('RelatedEntityLinksList', 'renl_entity2', 5, NULL, NULL, NULL);

INSERT INTO custom_captions (capt_family, capt_code, capt_us, capt_order) VALUES
  ('renl_type', 'parent', 'Parent', 1), ('renl_type', 'child', 'Child', 2), ('renl_type', 'sibling', 'Sibling', 3),
  ('rend_type', 'parent', 'Parent', 1), ('rend_type', 'child', 'Child', 2), ('rend_type', 'sibling', 'Sibling', 3),
  ('renl_color', 'FFFFFF', 'White', 1), ('renl_color', 'FFCC66', 'Orange', 2), ('renl_color', '99CCFF', 'Blue', 3),
  ('renl_color', '99CC99', 'Green', 4),
  ('SS_RelViewFields', 'Person', 'pers_firstname, pers_lastname', 0),
  ('GenCaptions', 'RelatedEntityLink', 'Related Entity Link', 0), ('GenCaptions', 'Relationships', 'Relationships', 0),
  ('GenCaptions', 'ThereAreXXRelationships', 'There are {0} relationships using this link.', 0),
  ('Errors', 'ReciprocalNameMustBeDifferent', 'The reciprocal name must differ from the relationship name.', 0),
  ('Errors', 'RelatedEntityLinkAlreadyExists', 'This link between the entities already exists.', 0),
  ('RelatedEntityRelationship', 'CreateNewRelationship', 'Create a New Relationship', 0),
  ('RelatedEntityRelationship', 'NewParent', 'New Parent', 0), ('RelatedEntityRelationship', 'NewChild', 'New Child', 0),
  ('RelatedEntityRelationship', 'NewSibling', 'New Sibling', 0), ('RelatedEntityRelationship', 'ParentOf', 'Parent of', 0),
  ('RelatedEntityRelationship', 'ChildOf', 'Child of', 0), ('RelatedEntityRelationship', 'SiblingOf', 'Sibling of', 0),
  ('RelatedEntityRelationship', 'MaintainRelationship', 'Maintain Relationship', 0),
  ('RelatedEntityRelationship', 'RelationshipMaintenance', 'Relationship Maintenance', 0),
  ('RelatedEntityRelationship', 'NoRelationshipSelected', 'No relationship selected', 0),
  ('RelatedEntityRelationship', 'DeleteSelectedRelationships', 'Delete the selected relationships?', 0),
  ('Button', 'DeleteSelectedRelationships', 'Delete Selected', 0),
  ('ColNames', 'renl_relatedentitylinkid', 'Link Id', 0), ('ColNames', 'renl_type', 'Type', 0),
  ('ColNames', 'renl_entity1', 'Entity', 0), ('ColNames', 'renl_entity2', 'Related Entity', 0),
  ('ColNames', 'renl_relationship', 'Relationship', 0), ('ColNames', 'renl_reciprocal', 'Reciprocal', 0),
  ('ColNames', 'renl_description', 'Description', 0), ('ColNames', 'renl_color', 'Colour', 0),
  ('ColNames', 'rend_type', 'Type', 0), ('ColNames', 'rend_relatedentitylinkid', 'Relationship', 0),
  ('ColNames', 'rend_entity2id', 'Related Record', 0), ('ColNames', 'rend_notes', 'Notes', 0),
  ('ColNames', 'rend_deleted', 'Delete', 0);
