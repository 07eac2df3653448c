-- Alravia Core stored procedures for MariaDB 10.11: root, domain, theme, tag, group, comment,
-- component, master template, publish and ping service providers (node and control procedures
-- live in their own file). Procedure parameters carry the callers' names without the @, so every
-- column reference is qualified by a table alias (an unqualified name would mean the parameter).
-- The rows-affected count a CALL returns is the sum over all the statements it runs (see
-- 01_tables.sql), so a procedure whose count is checked writes only its main row; rows left
-- behind by such a delete are ignored by every read. A Nothing value arrives as NULL.
-- Procedures are created without strict mode so that over-long strings are cut to the
-- parameter size, as SqlClient does.

SET SESSION sql_mode = 'ERROR_FOR_DIVISION_BY_ZERO,NO_AUTO_CREATE_USER,NO_ENGINE_SUBSTITUTION';

DELIMITER //

-- ===================================================================== root

DROP PROCEDURE IF EXISTS alravia_core_root_GetRoot_sp //
CREATE PROCEDURE alravia_core_root_GetRoot_sp(IN root_id INT)
BEGIN
    SELECT r.* FROM alravia_root_tbl r WHERE r.root_id = root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_root_GetAdminInitialRoot_sp //
CREATE PROCEDURE alravia_core_root_GetAdminInitialRoot_sp()
BEGIN
    SELECT r.* FROM alravia_root_tbl r WHERE r.admin_initial_root = 1 ORDER BY r.root_id LIMIT 1;
END //

DROP PROCEDURE IF EXISTS alravia_core_root_GetRootByDomainName_sp //
CREATE PROCEDURE alravia_core_root_GetRootByDomainName_sp(IN domain_name VARCHAR(255))
BEGIN
    SELECT r.* FROM alravia_root_tbl r
        JOIN alravia_domain_tbl d ON d.root_id = r.root_id
        WHERE d.domain_name = domain_name
        ORDER BY d.primary_domain DESC, d.domain_id LIMIT 1;
END //

DROP PROCEDURE IF EXISTS alravia_core_root_GetRoots_sp //
CREATE PROCEDURE alravia_core_root_GetRoots_sp()
BEGIN
    SELECT r.* FROM alravia_root_tbl r ORDER BY r.root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_root_InsertRoot_sp //
CREATE PROCEDURE alravia_core_root_InsertRoot_sp(IN name VARCHAR(50), IN description VARCHAR(500),
    IN admin_initial_root TINYINT(1), IN default_node_id INT, IN child_layout_node_id INT,
    IN embedded_control_node_id INT, IN enforce_primary_domain TINYINT(1),
    IN last_modified_by VARCHAR(50), OUT root_id INT)
BEGIN
    INSERT INTO alravia_root_tbl (name, description, admin_initial_root, default_node_id,
        child_layout_node_id, embedded_control_node_id, enforce_primary_domain,
        created_date, last_modified_date, last_modified_by)
    VALUES (IFNULL(name, ''), description, IFNULL(admin_initial_root, 0), default_node_id,
        child_layout_node_id, embedded_control_node_id, IFNULL(enforce_primary_domain, 0),
        NOW(), NOW(), last_modified_by);
    SET root_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_root_UpdateRoot_sp //
CREATE PROCEDURE alravia_core_root_UpdateRoot_sp(IN root_id INT, IN name VARCHAR(50),
    IN description VARCHAR(500), IN admin_initial_root TINYINT(1), IN default_node_id INT,
    IN child_layout_node_id INT, IN embedded_control_node_id INT,
    IN enforce_primary_domain TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_root_tbl r SET
        r.name = IFNULL(name, ''), r.description = description,
        r.admin_initial_root = IFNULL(admin_initial_root, 0), r.default_node_id = default_node_id,
        r.child_layout_node_id = child_layout_node_id,
        r.embedded_control_node_id = embedded_control_node_id,
        r.enforce_primary_domain = IFNULL(enforce_primary_domain, 0),
        r.last_modified_date = NOW(), r.last_modified_by = last_modified_by
    WHERE r.root_id = root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_root_DeleteRoot_sp //
CREATE PROCEDURE alravia_core_root_DeleteRoot_sp(IN root_id INT)
BEGIN
    DELETE r FROM alravia_root_tbl r WHERE r.root_id = root_id;
END //

-- Moves the flag to this root; nothing changes (count 0) when the root does not exist.
DROP PROCEDURE IF EXISTS alravia_core_root_SetAdminInitialRoot_sp //
CREATE PROCEDURE alravia_core_root_SetAdminInitialRoot_sp(IN root_id INT)
BEGIN
    IF EXISTS (SELECT 1 FROM alravia_root_tbl r WHERE r.root_id = root_id) THEN
        UPDATE alravia_root_tbl r SET r.admin_initial_root = 0
            WHERE r.root_id <> root_id AND r.admin_initial_root = 1;
        UPDATE alravia_root_tbl r SET r.admin_initial_root = 1, r.last_modified_date = NOW()
            WHERE r.root_id = root_id;
    END IF;
END //

-- ===================================================================== domain

DROP PROCEDURE IF EXISTS alravia_core_domain_GetDomainByID_sp //
CREATE PROCEDURE alravia_core_domain_GetDomainByID_sp(IN domain_id INT)
BEGIN
    SELECT d.* FROM alravia_domain_tbl d WHERE d.domain_id = domain_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_domain_GetPrimaryDomain_sp //
CREATE PROCEDURE alravia_core_domain_GetPrimaryDomain_sp(IN root_id INT)
BEGIN
    SELECT d.* FROM alravia_domain_tbl d
        WHERE d.root_id = root_id AND d.primary_domain = 1 ORDER BY d.domain_id LIMIT 1;
END //

-- root_id NULL (or not sent) gives every domain.
DROP PROCEDURE IF EXISTS alravia_core_domain_GetDomains_sp //
CREATE PROCEDURE alravia_core_domain_GetDomains_sp(IN root_id INT)
BEGIN
    SELECT d.* FROM alravia_domain_tbl d
        WHERE root_id IS NULL OR d.root_id = root_id ORDER BY d.domain_name;
END //

-- A new primary domain takes the flag from the root's other domains.
DROP PROCEDURE IF EXISTS alravia_core_domain_InsertDomain_sp //
CREATE PROCEDURE alravia_core_domain_InsertDomain_sp(IN root_id INT, IN domain_name VARCHAR(255),
    IN primary_domain TINYINT(1), IN last_modified_by VARCHAR(50), OUT domain_id INT)
BEGIN
    IF primary_domain = 1 THEN
        UPDATE alravia_domain_tbl d SET d.primary_domain = 0
            WHERE d.root_id <=> root_id AND d.primary_domain = 1;
    END IF;
    INSERT INTO alravia_domain_tbl (root_id, domain_name, primary_domain,
        created_date, last_modified_date, last_modified_by)
    VALUES (root_id, IFNULL(domain_name, ''), IFNULL(primary_domain, 0), NOW(), NOW(), last_modified_by);
    SET domain_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_domain_UpdateDomain_sp //
CREATE PROCEDURE alravia_core_domain_UpdateDomain_sp(IN domain_id INT, IN root_id INT,
    IN domain_name VARCHAR(255), IN primary_domain TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    -- Taking the flag from another domain adds that row to the count (the caller wants 1).
    IF primary_domain = 1 AND EXISTS (SELECT 1 FROM alravia_domain_tbl d WHERE d.domain_id = domain_id) THEN
        UPDATE alravia_domain_tbl d SET d.primary_domain = 0
            WHERE d.root_id <=> root_id AND d.primary_domain = 1 AND d.domain_id <> domain_id;
    END IF;
    UPDATE alravia_domain_tbl d SET d.root_id = root_id, d.domain_name = IFNULL(domain_name, ''),
        d.primary_domain = IFNULL(primary_domain, 0),
        d.last_modified_date = NOW(), d.last_modified_by = last_modified_by
    WHERE d.domain_id = domain_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_domain_DeleteDomain_sp //
CREATE PROCEDURE alravia_core_domain_DeleteDomain_sp(IN domain_id INT)
BEGIN
    DELETE d FROM alravia_domain_tbl d WHERE d.domain_id = domain_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_domain_DeleteDomainByRootID_sp //
CREATE PROCEDURE alravia_core_domain_DeleteDomainByRootID_sp(IN root_id INT)
BEGIN
    DELETE d FROM alravia_domain_tbl d WHERE d.root_id = root_id;
END //

-- ===================================================================== theme

DROP PROCEDURE IF EXISTS alravia_core_theme_GetTheme_sp //
CREATE PROCEDURE alravia_core_theme_GetTheme_sp(IN theme_id INT)
BEGIN
    SELECT t.* FROM alravia_theme_tbl t WHERE t.theme_id = theme_id;
END //

-- root_id NULL (or not sent) gives every theme.
DROP PROCEDURE IF EXISTS alravia_core_theme_GetThemes_sp //
CREATE PROCEDURE alravia_core_theme_GetThemes_sp(IN root_id INT)
BEGIN
    SELECT t.* FROM alravia_theme_tbl t
        WHERE root_id IS NULL OR t.root_id = root_id ORDER BY t.name;
END //

-- The themes that the root's pages use.
DROP PROCEDURE IF EXISTS alravia_core_theme_GetCurrentNodeThemes_sp //
CREATE PROCEDURE alravia_core_theme_GetCurrentNodeThemes_sp(IN root_id INT)
BEGIN
    SELECT t.* FROM alravia_theme_tbl t
        WHERE t.theme_id IN (SELECT n.theme_id FROM alravia_node_tbl n WHERE n.root_id = root_id)
        ORDER BY t.name;
END //

DROP PROCEDURE IF EXISTS alravia_core_theme_InsertTheme_sp //
CREATE PROCEDURE alravia_core_theme_InsertTheme_sp(IN root_id INT, IN name VARCHAR(50),
    IN last_modified_by VARCHAR(50), OUT theme_id INT)
BEGIN
    INSERT INTO alravia_theme_tbl (root_id, name, created_date, last_modified_date, last_modified_by)
    VALUES (IFNULL(root_id, 0), name, NOW(), NOW(), last_modified_by);
    SET theme_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_theme_UpdateTheme_sp //
CREATE PROCEDURE alravia_core_theme_UpdateTheme_sp(IN theme_id INT, IN root_id INT,
    IN name VARCHAR(50), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_theme_tbl t SET t.root_id = IFNULL(root_id, 0), t.name = name,
        t.last_modified_date = NOW(), t.last_modified_by = last_modified_by
    WHERE t.theme_id = theme_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_theme_DeleteTheme_sp //
CREATE PROCEDURE alravia_core_theme_DeleteTheme_sp(IN theme_id INT)
BEGIN
    DELETE t FROM alravia_theme_tbl t WHERE t.theme_id = theme_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_theme_DeleteThemeByRootID_sp //
CREATE PROCEDURE alravia_core_theme_DeleteThemeByRootID_sp(IN root_id INT)
BEGIN
    DELETE t FROM alravia_theme_tbl t WHERE t.root_id = root_id;
END //

-- 1 when no page of the root has a theme other than theme_id (NULL = no theme).
DROP PROCEDURE IF EXISTS alravia_core_theme_AllNodesInRootHaveTheme_sp //
CREATE PROCEDURE alravia_core_theme_AllNodesInRootHaveTheme_sp(IN root_id INT, IN theme_id INT)
BEGIN
    SELECT CASE WHEN EXISTS (SELECT 1 FROM alravia_node_tbl n
        WHERE n.root_id = root_id AND NOT (n.theme_id <=> theme_id)) THEN 0 ELSE 1 END AS all_have_theme;
END //

-- ===================================================================== tag
-- Every tag row carries `count`: how many entities the tag is on (links to a deleted page,
-- which node_DeleteNode leaves behind, are not counted). A tag whose bundle is gone
-- reads as unbundled (DeleteTagBundle removes only the bundle row).

DROP PROCEDURE IF EXISTS alravia_core_tag_GetTag_sp //
CREATE PROCEDURE alravia_core_tag_GetTag_sp(IN tag_id INT)
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref x WHERE x.tag_id = t.tag_id
            AND (x.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = x.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id WHERE t.tag_id = tag_id;
END //

-- entity_type NULL counts every tagged entity, otherwise only those of that type.
DROP PROCEDURE IF EXISTS alravia_core_tag_GetTags_sp //
CREATE PROCEDURE alravia_core_tag_GetTags_sp(IN root_id INT, IN entity_type VARCHAR(2))
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref x
            WHERE x.tag_id = t.tag_id AND (entity_type IS NULL OR x.entity_type = entity_type)
            AND (x.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = x.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id WHERE t.root_id = root_id ORDER BY t.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_GetTagsByNodeID_sp //
CREATE PROCEDURE alravia_core_tag_GetTagsByNodeID_sp(IN node_id INT)
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref c WHERE c.tag_id = t.tag_id
            AND (c.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = c.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id
        JOIN alravia_taggedentity_xref x ON x.tag_id = t.tag_id
        JOIN alravia_node_tbl n ON n.entity_key = x.entity_key
        WHERE n.node_id = node_id ORDER BY t.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_GetTagsByEntityKey_sp //
CREATE PROCEDURE alravia_core_tag_GetTagsByEntityKey_sp(IN entity_key CHAR(36))
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref c WHERE c.tag_id = t.tag_id
            AND (c.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = c.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id
        JOIN alravia_taggedentity_xref x ON x.tag_id = t.tag_id
        WHERE x.entity_key = entity_key ORDER BY t.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_GetBundledTags_sp //
CREATE PROCEDURE alravia_core_tag_GetBundledTags_sp(IN bundle_id INT)
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref x WHERE x.tag_id = t.tag_id
            AND (x.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = x.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id WHERE b.bundle_id = bundle_id ORDER BY t.Name;
END //

-- Tags that can still go into a bundle: not bundled and not reserved for code.
DROP PROCEDURE IF EXISTS alravia_core_tag_GetBundableTags_sp //
CREATE PROCEDURE alravia_core_tag_GetBundableTags_sp(IN root_id INT)
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref x WHERE x.tag_id = t.tag_id
            AND (x.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = x.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id
        WHERE t.root_id = root_id AND b.bundle_id IS NULL AND t.used_by_code = 0 ORDER BY t.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_GetUnbundledTags_sp //
CREATE PROCEDURE alravia_core_tag_GetUnbundledTags_sp(IN root_id INT)
BEGIN
    SELECT t.tag_id, t.root_id, b.bundle_id, t.Name, t.used_by_code,
        (SELECT COUNT(*) FROM alravia_taggedentity_xref x WHERE x.tag_id = t.tag_id
            AND (x.entity_type <> 'n' OR EXISTS (SELECT 1 FROM alravia_node_tbl ln WHERE ln.entity_key = x.entity_key))) AS `count`,
        t.created_date, t.last_modified_date, t.last_modified_by
        FROM alravia_tag_tbl t
        LEFT JOIN alravia_tagbundle_tbl b ON b.bundle_id = t.bundle_id WHERE t.root_id = root_id AND b.bundle_id IS NULL ORDER BY t.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_GetTagBundles_sp //
CREATE PROCEDURE alravia_core_tag_GetTagBundles_sp(IN root_id INT)
BEGIN
    SELECT b.* FROM alravia_tagbundle_tbl b WHERE b.root_id = root_id ORDER BY b.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_InsertTag_sp //
CREATE PROCEDURE alravia_core_tag_InsertTag_sp(IN root_id INT, IN bundle_id INT, IN Name VARCHAR(50),
    IN used_by_code TINYINT(1), IN last_modified_by VARCHAR(50), OUT tag_id INT)
BEGIN
    INSERT INTO alravia_tag_tbl (root_id, bundle_id, Name, used_by_code,
        created_date, last_modified_date, last_modified_by)
    VALUES (root_id, bundle_id, IFNULL(Name, ''), IFNULL(used_by_code, 0), NOW(), NOW(), last_modified_by);
    SET tag_id = LAST_INSERT_ID();
END //

-- Finds the tag by root and name (creating it when missing), then tags the entity. A repeat
-- of an existing link refreshes it, so the count is 1 or more either way.
DROP PROCEDURE IF EXISTS alravia_core_tag_InsertTaggedEntity_sp //
CREATE PROCEDURE alravia_core_tag_InsertTaggedEntity_sp(IN root_id INT, IN Name VARCHAR(50),
    IN entity_key CHAR(36), IN entity_type VARCHAR(2), IN last_modified_by VARCHAR(50))
BEGIN
    DECLARE v_tag_id INT DEFAULT NULL;
    SELECT t.tag_id INTO v_tag_id FROM alravia_tag_tbl t
        WHERE t.root_id = root_id AND t.Name = Name LIMIT 1;
    IF v_tag_id IS NULL THEN
        INSERT INTO alravia_tag_tbl (root_id, bundle_id, Name, used_by_code,
            created_date, last_modified_date, last_modified_by)
        VALUES (root_id, NULL, IFNULL(Name, ''), 0, NOW(), NOW(), last_modified_by);
        SET v_tag_id = LAST_INSERT_ID();
    END IF;
    INSERT INTO alravia_taggedentity_xref (tag_id, entity_key, entity_type,
        created_date, last_modified_date, last_modified_by)
    VALUES (v_tag_id, entity_key, IFNULL(entity_type, 'n'), NOW(), NOW(), last_modified_by)
    ON DUPLICATE KEY UPDATE entity_type = VALUES(entity_type),
        last_modified_date = VALUES(last_modified_date), last_modified_by = VALUES(last_modified_by);
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_UpdateTag_sp //
CREATE PROCEDURE alravia_core_tag_UpdateTag_sp(IN tag_id INT, IN bundle_id INT, IN Name VARCHAR(50),
    IN used_by_code TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_tag_tbl t SET t.bundle_id = bundle_id, t.Name = IFNULL(Name, ''),
        t.used_by_code = IFNULL(used_by_code, 0),
        t.last_modified_date = NOW(), t.last_modified_by = last_modified_by
    WHERE t.tag_id = tag_id;
END //

-- Only the tag row goes (the caller wants a count of 1); its links then match no tag.
DROP PROCEDURE IF EXISTS alravia_core_tag_DeleteTag_sp //
CREATE PROCEDURE alravia_core_tag_DeleteTag_sp(IN tag_id INT)
BEGIN
    DELETE t FROM alravia_tag_tbl t WHERE t.tag_id = tag_id;
END //

-- tag_id NULL removes every tag from the entity.
DROP PROCEDURE IF EXISTS alravia_core_tag_DeleteEntityTag_sp //
CREATE PROCEDURE alravia_core_tag_DeleteEntityTag_sp(IN entity_key CHAR(36), IN tag_id INT)
BEGIN
    DELETE x FROM alravia_taggedentity_xref x
        WHERE x.entity_key = entity_key AND (tag_id IS NULL OR x.tag_id = tag_id);
END //

DROP PROCEDURE IF EXISTS alravia_core_tag_InsertTagBundle_sp //
CREATE PROCEDURE alravia_core_tag_InsertTagBundle_sp(IN root_id INT, IN Name VARCHAR(50),
    IN last_modified_by VARCHAR(50), OUT bundle_id INT)
BEGIN
    INSERT INTO alravia_tagbundle_tbl (root_id, Name, created_date, last_modified_date, last_modified_by)
    VALUES (root_id, Name, NOW(), NOW(), last_modified_by);
    SET bundle_id = LAST_INSERT_ID();
END //

-- Only the bundle row goes (the caller wants a count of 1); its tags then read as unbundled.
DROP PROCEDURE IF EXISTS alravia_core_tag_DeleteTagBundle_sp //
CREATE PROCEDURE alravia_core_tag_DeleteTagBundle_sp(IN bundle_id INT)
BEGIN
    DELETE b FROM alravia_tagbundle_tbl b WHERE b.bundle_id = bundle_id;
END //

-- ===================================================================== group

DROP PROCEDURE IF EXISTS alravia_core_group_GetGroup_sp //
CREATE PROCEDURE alravia_core_group_GetGroup_sp(IN group_id INT)
BEGIN
    SELECT g.* FROM alravia_group_tbl g WHERE g.group_id = group_id;
END //

-- root_id NULL (or not sent) gives every group.
DROP PROCEDURE IF EXISTS alravia_core_group_GetGroups_sp //
CREATE PROCEDURE alravia_core_group_GetGroups_sp(IN root_id INT)
BEGIN
    SELECT g.* FROM alravia_group_tbl g
        WHERE root_id IS NULL OR g.root_id = root_id ORDER BY g.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_group_InsertGroup_sp //
CREATE PROCEDURE alravia_core_group_InsertGroup_sp(IN root_id INT, IN Name VARCHAR(50),
    IN Description VARCHAR(255), IN last_modified_by VARCHAR(50), OUT group_id INT)
BEGIN
    INSERT INTO alravia_group_tbl (root_id, Name, Description, created_date, last_modified_date, last_modified_by)
    VALUES (root_id, IFNULL(Name, ''), Description, NOW(), NOW(), last_modified_by);
    SET group_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_group_UpdateGroup_sp //
CREATE PROCEDURE alravia_core_group_UpdateGroup_sp(IN group_id INT, IN root_id INT, IN Name VARCHAR(50),
    IN Description VARCHAR(255), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_group_tbl g SET g.root_id = root_id, g.Name = IFNULL(Name, ''),
        g.Description = Description, g.last_modified_date = NOW(), g.last_modified_by = last_modified_by
    WHERE g.group_id = group_id;
END //

-- Only the group row goes (the caller wants a count of 1); its links then match no group.
DROP PROCEDURE IF EXISTS alravia_core_group_DeleteGroup_sp //
CREATE PROCEDURE alravia_core_group_DeleteGroup_sp(IN group_id INT)
BEGIN
    DELETE g FROM alravia_group_tbl g WHERE g.group_id = group_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_group_GetGroupsByNodeID_sp //
CREATE PROCEDURE alravia_core_group_GetGroupsByNodeID_sp(IN node_id INT)
BEGIN
    SELECT g.* FROM alravia_group_tbl g
        JOIN alravia_nodegroup_xref x ON x.group_id = g.group_id
        WHERE x.node_id = node_id ORDER BY g.Name;
END //

-- The root's groups that the node is not in yet.
DROP PROCEDURE IF EXISTS alravia_core_group_GetGroupsAvailableToNodeID_sp //
CREATE PROCEDURE alravia_core_group_GetGroupsAvailableToNodeID_sp(IN root_id INT, IN node_id INT)
BEGIN
    SELECT g.* FROM alravia_group_tbl g
        WHERE g.root_id = root_id
          AND NOT EXISTS (SELECT 1 FROM alravia_nodegroup_xref x
                          WHERE x.group_id = g.group_id AND x.node_id = node_id)
        ORDER BY g.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_group_InsertNodeIntoGroup_sp //
CREATE PROCEDURE alravia_core_group_InsertNodeIntoGroup_sp(IN node_id INT, IN group_id INT,
    IN last_modified_by VARCHAR(50))
BEGIN
    INSERT IGNORE INTO alravia_nodegroup_xref (node_id, group_id, created_date, last_modified_date, last_modified_by)
    VALUES (node_id, group_id, NOW(), NOW(), last_modified_by);
END //

DROP PROCEDURE IF EXISTS alravia_core_group_DeleteNodeFromAllGroups_sp //
CREATE PROCEDURE alravia_core_group_DeleteNodeFromAllGroups_sp(IN node_id INT)
BEGIN
    DELETE x FROM alravia_nodegroup_xref x WHERE x.node_id = node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_group_DeleteNodeFromGroup_sp //
CREATE PROCEDURE alravia_core_group_DeleteNodeFromGroup_sp(IN node_id INT, IN group_id INT)
BEGIN
    DELETE x FROM alravia_nodegroup_xref x WHERE x.node_id = node_id AND x.group_id = group_id;
END //

-- ===================================================================== comment
-- Comments have no root_id: root-scoped lists go through the page that owns the comment.

DROP PROCEDURE IF EXISTS alravia_core_comment_GetComment_sp //
CREATE PROCEDURE alravia_core_comment_GetComment_sp(IN comment_id INT)
BEGIN
    SELECT c.* FROM alravia_comment_tbl c WHERE c.comment_id = comment_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_GetCommentByCommentyKey_sp //
CREATE PROCEDURE alravia_core_comment_GetCommentByCommentyKey_sp(IN comment_key CHAR(36))
BEGIN
    SELECT c.* FROM alravia_comment_tbl c WHERE c.comment_key = comment_key;
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_GetComments_sp //
CREATE PROCEDURE alravia_core_comment_GetComments_sp(IN entity_key CHAR(36))
BEGIN
    SELECT c.* FROM alravia_comment_tbl c WHERE c.entity_key = entity_key
        ORDER BY c.date_added, c.comment_id;
END //

-- The newest max_count comments of the root, newest first (0 or less gives none).
DROP PROCEDURE IF EXISTS alravia_core_comment_GetLastComments_sp //
CREATE PROCEDURE alravia_core_comment_GetLastComments_sp(IN root_id INT, IN max_count INT)
BEGIN
    DECLARE v_max INT DEFAULT GREATEST(IFNULL(max_count, 0), 0);
    SELECT c.* FROM alravia_comment_tbl c
        JOIN alravia_node_tbl n ON n.entity_key = c.entity_key
        WHERE n.root_id = root_id
        ORDER BY c.date_added DESC, c.comment_id DESC LIMIT v_max;
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_GetCommentsByDateRange_sp //
CREATE PROCEDURE alravia_core_comment_GetCommentsByDateRange_sp(IN root_id INT, IN start_date DATETIME,
    IN end_date DATETIME)
BEGIN
    SELECT c.* FROM alravia_comment_tbl c
        JOIN alravia_node_tbl n ON n.entity_key = c.entity_key
        WHERE n.root_id = root_id AND c.date_added BETWEEN start_date AND end_date
        ORDER BY c.date_added DESC, c.comment_id DESC;
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_GetCommentsNotApproved_sp //
CREATE PROCEDURE alravia_core_comment_GetCommentsNotApproved_sp(IN root_id INT)
BEGIN
    SELECT c.* FROM alravia_comment_tbl c
        JOIN alravia_node_tbl n ON n.entity_key = c.entity_key
        WHERE n.root_id = root_id AND c.approved = 0
        ORDER BY c.date_added DESC, c.comment_id DESC;
END //

-- comment_key is not sent: the column default makes a new one.
DROP PROCEDURE IF EXISTS alravia_core_comment_InsertComment_sp //
CREATE PROCEDURE alravia_core_comment_InsertComment_sp(IN entity_key CHAR(36), IN author VARCHAR(50),
    IN email VARCHAR(50), IN website VARCHAR(255), IN date_added DATETIME, IN body LONGTEXT,
    IN ip VARCHAR(50), IN approved TINYINT(1), IN notify TINYINT(1), IN spam TINYINT(1),
    IN last_modified_by VARCHAR(50), OUT comment_id INT)
BEGIN
    INSERT INTO alravia_comment_tbl (entity_key, author, email, website, date_added, body, ip,
        approved, notify, spam, created_date, last_modified_date, last_modified_by)
    VALUES (entity_key, author, email, website, IFNULL(date_added, NOW()), body, ip,
        IFNULL(approved, 0), IFNULL(notify, 0), IFNULL(spam, 0), NOW(), NOW(), last_modified_by);
    SET comment_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_UpdateComment_sp //
CREATE PROCEDURE alravia_core_comment_UpdateComment_sp(IN comment_id INT, IN entity_key CHAR(36),
    IN author VARCHAR(50), IN email VARCHAR(50), IN website VARCHAR(255), IN date_added DATETIME,
    IN body LONGTEXT, IN approved TINYINT(1), IN spam TINYINT(1), IN notify TINYINT(1),
    IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_comment_tbl c SET c.entity_key = entity_key, c.author = author, c.email = email,
        c.website = website, c.date_added = IFNULL(date_added, c.date_added), c.body = body,
        c.approved = IFNULL(approved, 0), c.spam = IFNULL(spam, 0), c.notify = IFNULL(notify, 0),
        c.last_modified_date = NOW(), c.last_modified_by = last_modified_by
    WHERE c.comment_id = comment_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_comment_DeleteComment_sp //
CREATE PROCEDURE alravia_core_comment_DeleteComment_sp(IN comment_id INT)
BEGIN
    DELETE c FROM alravia_comment_tbl c WHERE c.comment_id = comment_id;
END //

-- ===================================================================== component (read only; seed rows)

DROP PROCEDURE IF EXISTS alravia_core_component_GetComponent_sp //
CREATE PROCEDURE alravia_core_component_GetComponent_sp(IN component_id INT)
BEGIN
    SELECT c.* FROM alravia_component_tbl c WHERE c.component_id = component_id;
END //

-- root_id NULL (not sent, or 0) gives every component; otherwise the root's own and the shared ones.
DROP PROCEDURE IF EXISTS alravia_core_component_GetComponents_sp //
CREATE PROCEDURE alravia_core_component_GetComponents_sp(IN root_id INT)
BEGIN
    SELECT c.* FROM alravia_component_tbl c
        WHERE root_id IS NULL OR c.root_id IS NULL OR c.root_id = root_id
        ORDER BY c.component_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_component_GetComponentsManageNode_sp //
CREATE PROCEDURE alravia_core_component_GetComponentsManageNode_sp(IN root_id INT)
BEGIN
    SELECT c.* FROM alravia_component_tbl c
        WHERE c.manages_node = 1 AND (c.root_id IS NULL OR c.root_id = root_id)
        ORDER BY c.component_id;
END //

-- ===================================================================== master template

DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_GetMasterTemplate_sp //
CREATE PROCEDURE alravia_core_mastertemplate_GetMasterTemplate_sp(IN master_template_id INT)
BEGIN
    SELECT m.* FROM alravia_mastertemplate_tbl m WHERE m.master_template_id = master_template_id;
END //

-- The BLL creates this one itself (root 0, this name) when it is missing.
DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_GetEmbeddedControlsMasterTemplate_sp //
CREATE PROCEDURE alravia_core_mastertemplate_GetEmbeddedControlsMasterTemplate_sp()
BEGIN
    SELECT m.* FROM alravia_mastertemplate_tbl m
        WHERE m.root_id = 0 AND m.Name = 'Embedded Controls Master'
        ORDER BY m.master_template_id LIMIT 1;
END //

-- root_id NULL (or not sent) gives every template.
DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_GetMasterTemplates_sp //
CREATE PROCEDURE alravia_core_mastertemplate_GetMasterTemplates_sp(IN root_id INT)
BEGIN
    SELECT m.* FROM alravia_mastertemplate_tbl m
        WHERE root_id IS NULL OR m.root_id = root_id ORDER BY m.Name;
END //

DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_InsertMasterTemplate_sp //
CREATE PROCEDURE alravia_core_mastertemplate_InsertMasterTemplate_sp(IN root_id INT, IN Name VARCHAR(255),
    IN master_virtual_path VARCHAR(500), IN last_modified_by VARCHAR(50), OUT master_template_id INT)
BEGIN
    INSERT INTO alravia_mastertemplate_tbl (root_id, Name, master_virtual_path,
        created_date, last_modified_date, last_modified_by)
    VALUES (IFNULL(root_id, 0), Name, master_virtual_path, NOW(), NOW(), last_modified_by);
    SET master_template_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_UpdateMasterTemplate_sp //
CREATE PROCEDURE alravia_core_mastertemplate_UpdateMasterTemplate_sp(IN master_template_id INT,
    IN root_id INT, IN Name VARCHAR(255), IN master_virtual_path VARCHAR(500), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_mastertemplate_tbl m SET m.root_id = IFNULL(root_id, 0), m.Name = Name,
        m.master_virtual_path = master_virtual_path,
        m.last_modified_date = NOW(), m.last_modified_by = last_modified_by
    WHERE m.master_template_id = master_template_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_DeleteMasterTemplate_sp //
CREATE PROCEDURE alravia_core_mastertemplate_DeleteMasterTemplate_sp(IN master_template_id INT)
BEGIN
    DELETE m FROM alravia_mastertemplate_tbl m WHERE m.master_template_id = master_template_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_mastertemplate_DeleteMasterTemplateByRootID_sp //
CREATE PROCEDURE alravia_core_mastertemplate_DeleteMasterTemplateByRootID_sp(IN root_id INT)
BEGIN
    DELETE m FROM alravia_mastertemplate_tbl m WHERE m.root_id = root_id;
END //

-- ===================================================================== publish
-- publish_type: 'w' working, 'p' pending, 'c' current, 'a' archive.

DROP PROCEDURE IF EXISTS alravia_core_publish_GetPublish_sp //
CREATE PROCEDURE alravia_core_publish_GetPublish_sp(IN publish_id INT)
BEGIN
    SELECT p.* FROM alravia_publish_tbl p WHERE p.publish_id = publish_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_GetCurrentPublish_sp //
CREATE PROCEDURE alravia_core_publish_GetCurrentPublish_sp(IN root_id INT)
BEGIN
    SELECT p.* FROM alravia_publish_tbl p WHERE p.root_id = root_id AND p.publish_type = 'c'
        ORDER BY p.publish_date DESC, p.publish_id DESC LIMIT 1;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_GetPublishes_sp //
CREATE PROCEDURE alravia_core_publish_GetPublishes_sp(IN root_id INT, IN publish_type CHAR(1))
BEGIN
    SELECT p.* FROM alravia_publish_tbl p WHERE p.root_id = root_id AND p.publish_type = publish_type
        ORDER BY p.publish_date, p.publish_id;
END //

-- Oldest first: each is promoted in turn, so the newest ends up current.
DROP PROCEDURE IF EXISTS alravia_core_publish_GetPendingPublishesQualifiedToPublish_sp //
CREATE PROCEDURE alravia_core_publish_GetPendingPublishesQualifiedToPublish_sp(IN root_id INT)
BEGIN
    SELECT p.* FROM alravia_publish_tbl p
        WHERE p.root_id = root_id AND p.publish_type = 'p' AND p.publish_date <= NOW()
        ORDER BY p.publish_date, p.publish_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_InsertPublish_sp //
CREATE PROCEDURE alravia_core_publish_InsertPublish_sp(IN root_id INT, IN publish_date DATETIME,
    IN publish_type VARCHAR(50), IN header_includes VARCHAR(500), IN last_modified_by VARCHAR(50),
    OUT publish_id INT)
BEGIN
    INSERT INTO alravia_publish_tbl (root_id, publish_date, publish_type, header_includes,
        created_date, last_modified_date, last_modified_by)
    VALUES (root_id, IFNULL(publish_date, NOW()), IFNULL(publish_type, ''), header_includes,
        NOW(), NOW(), last_modified_by);
    SET publish_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_UpdatePublish_sp //
CREATE PROCEDURE alravia_core_publish_UpdatePublish_sp(IN publish_id INT, IN root_id INT,
    IN publish_date DATETIME, IN publish_type VARCHAR(50), IN header_includes VARCHAR(500),
    IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_publish_tbl p SET p.root_id = root_id,
        p.publish_date = IFNULL(publish_date, p.publish_date),
        p.publish_type = IFNULL(publish_type, p.publish_type), p.header_includes = header_includes,
        p.last_modified_date = NOW(), p.last_modified_by = last_modified_by
    WHERE p.publish_id = publish_id;
END //

-- Takes the publish's tasks and page modules (with their settings and html) along.
DROP PROCEDURE IF EXISTS alravia_core_publish_DeletePublish_sp //
CREATE PROCEDURE alravia_core_publish_DeletePublish_sp(IN publish_id INT)
BEGIN
    DELETE t FROM alravia_publishtask_tbl t WHERE t.publish_id = publish_id;
    DELETE s FROM alravia_nodecontrolsetting_tbl s
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = s.node_control_id
        WHERE nc.publish_id = publish_id;
    DELETE h FROM alravia_nodecontrolhtml_tbl h
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = h.node_control_id
        WHERE nc.publish_id = publish_id;
    DELETE nc FROM alravia_nodecontrol_tbl nc WHERE nc.publish_id = publish_id;
    DELETE p FROM alravia_publish_tbl p WHERE p.publish_id = publish_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_WorkingPublishExists_sp //
CREATE PROCEDURE alravia_core_publish_WorkingPublishExists_sp(IN root_id INT)
BEGIN
    SELECT CASE WHEN EXISTS (SELECT 1 FROM alravia_publish_tbl p
        WHERE p.root_id = root_id AND p.publish_type = 'w') THEN 1 ELSE 0 END AS working_exists;
END //

-- Removes every archived publish (all roots) with its tasks and page modules.
DROP PROCEDURE IF EXISTS alravia_core_publish_PurgeArchivePublishes_sp //
CREATE PROCEDURE alravia_core_publish_PurgeArchivePublishes_sp()
BEGIN
    DELETE t FROM alravia_publishtask_tbl t
        JOIN alravia_publish_tbl p ON p.publish_id = t.publish_id WHERE p.publish_type = 'a';
    DELETE s FROM alravia_nodecontrolsetting_tbl s
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = s.node_control_id
        JOIN alravia_publish_tbl p ON p.publish_id = nc.publish_id WHERE p.publish_type = 'a';
    DELETE h FROM alravia_nodecontrolhtml_tbl h
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = h.node_control_id
        JOIN alravia_publish_tbl p ON p.publish_id = nc.publish_id WHERE p.publish_type = 'a';
    DELETE nc FROM alravia_nodecontrol_tbl nc
        JOIN alravia_publish_tbl p ON p.publish_id = nc.publish_id WHERE p.publish_type = 'a';
    DELETE p FROM alravia_publish_tbl p WHERE p.publish_type = 'a';
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_GetPublishTask_sp //
CREATE PROCEDURE alravia_core_publish_GetPublishTask_sp(IN publish_task_id INT)
BEGIN
    SELECT t.* FROM alravia_publishtask_tbl t WHERE t.publish_task_id = publish_task_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_GetPublishTasks_sp //
CREATE PROCEDURE alravia_core_publish_GetPublishTasks_sp(IN publish_id INT)
BEGIN
    SELECT t.* FROM alravia_publishtask_tbl t WHERE t.publish_id = publish_id ORDER BY t.publish_task_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_GetPublicTasksByTaskName_sp //
CREATE PROCEDURE alravia_core_publish_GetPublicTasksByTaskName_sp(IN publish_id INT, IN task VARCHAR(100))
BEGIN
    SELECT t.* FROM alravia_publishtask_tbl t WHERE t.publish_id = publish_id AND t.task = task
        ORDER BY t.publish_task_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_InsertPublishTask_sp //
CREATE PROCEDURE alravia_core_publish_InsertPublishTask_sp(IN publish_id INT, IN task VARCHAR(100),
    IN parameter_list VARCHAR(1000), IN last_modified_by VARCHAR(50), OUT publish_task_id INT)
BEGIN
    INSERT INTO alravia_publishtask_tbl (publish_id, task, parameter_list,
        created_date, last_modified_date, last_modified_by)
    VALUES (publish_id, IFNULL(task, ''), parameter_list, NOW(), NOW(), last_modified_by);
    SET publish_task_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_UpdatePublishTask_sp //
CREATE PROCEDURE alravia_core_publish_UpdatePublishTask_sp(IN publish_task_id INT, IN publish_id INT,
    IN task VARCHAR(100), IN parameter_list VARCHAR(1000), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_publishtask_tbl t SET t.publish_id = publish_id, t.task = IFNULL(task, ''),
        t.parameter_list = parameter_list,
        t.last_modified_date = NOW(), t.last_modified_by = last_modified_by
    WHERE t.publish_task_id = publish_task_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_publish_DeletePublishTask_sp //
CREATE PROCEDURE alravia_core_publish_DeletePublishTask_sp(IN publish_task_id INT)
BEGIN
    DELETE t FROM alravia_publishtask_tbl t WHERE t.publish_task_id = publish_task_id;
END //

-- ===================================================================== ping service

DROP PROCEDURE IF EXISTS alravia_core_pingservice_GetPingService_sp //
CREATE PROCEDURE alravia_core_pingservice_GetPingService_sp(IN ping_service_id INT)
BEGIN
    SELECT s.* FROM alravia_pingservice_tbl s WHERE s.ping_service_id = ping_service_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_pingservice_GetPingServices_sp //
CREATE PROCEDURE alravia_core_pingservice_GetPingServices_sp()
BEGIN
    SELECT s.* FROM alravia_pingservice_tbl s ORDER BY s.ping_service_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_pingservice_InsertPingService_sp //
CREATE PROCEDURE alravia_core_pingservice_InsertPingService_sp(IN uri VARCHAR(255),
    IN last_modified_by VARCHAR(50), OUT ping_service_id INT)
BEGIN
    INSERT INTO alravia_pingservice_tbl (uri, created_date, last_modified_date, last_modified_by)
    VALUES (uri, NOW(), NOW(), last_modified_by);
    SET ping_service_id = LAST_INSERT_ID();
END //

-- uri is 50 characters here (255 on insert), as the caller sizes it.
DROP PROCEDURE IF EXISTS alravia_core_pingservice_UpdatePingService_sp //
CREATE PROCEDURE alravia_core_pingservice_UpdatePingService_sp(IN ping_service_id INT, IN uri VARCHAR(255),
    IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_pingservice_tbl s SET s.uri = uri,
        s.last_modified_date = NOW(), s.last_modified_by = last_modified_by
    WHERE s.ping_service_id = ping_service_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_pingservice_DeletePingService_sp //
CREATE PROCEDURE alravia_core_pingservice_DeletePingService_sp(IN ping_service_id INT)
BEGIN
    DELETE s FROM alravia_pingservice_tbl s WHERE s.ping_service_id = ping_service_id;
END //

DELIMITER ;
