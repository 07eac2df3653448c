-- Alravia Core: the stored procedures of SqlNodeDataProvider and SqlControlDataProvider, for
-- MariaDB 10.11 (stand-in for SQL Server). Load after 01_tables.sql: mysql dbname < this file.
-- Parameter names equal the providers' @names without the @, so they also equal column names.
-- A parameter wins over a column of the same name inside a procedure, so every column below is
-- written with its table alias. MariaDB has no parameter defaults: an omitted or Nothing value
-- arrives as NULL, and NULL means "not given" where a caller may leave a parameter out.
-- Rows affected: MariaDB reports for a CALL the SUM of the rows of every statement the
-- procedure runs (a SELECT ... INTO counts 1; trigger and function statements count too; InnoDB
-- foreign-key cascades do not). So a procedure whose count is checked with "= 1" runs that one
-- statement only. An UPDATE counts the rows it finds (MySqlConnector asks for found rows).
-- The delete procedures therefore delete their own row only; rows left behind by a deleted node
-- (its node controls, group and tag links, comments) or node control (its settings and html)
-- are not returned by these procedures: ids are not reused, and the readers that cross nodes
-- join the node.

SET NAMES utf8mb4 COLLATE utf8mb4_general_ci;

DELIMITER //

-- ===========================================================================================
-- Node (SqlNodeDataProvider). Readers return every node column (SELECT n.*).
-- ===========================================================================================

-- Published = shown and its publish date reached.
DROP PROCEDURE IF EXISTS alravia_core_node_GetPublishedNode_sp //
CREATE PROCEDURE alravia_core_node_GetPublishedNode_sp(IN node_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.node_id = node_id AND n.display = 1 AND n.publish_date <= NOW();
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNode_sp //
CREATE PROCEDURE alravia_core_node_GetNode_sp(IN node_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n WHERE n.node_id = node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeByEntityKey_sp //
CREATE PROCEDURE alravia_core_node_GetNodeByEntityKey_sp(IN entity_key CHAR(36))
BEGIN
    SELECT n.* FROM alravia_node_tbl n WHERE n.entity_key = entity_key;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeByVirtualPathRewritten_sp //
CREATE PROCEDURE alravia_core_node_GetNodeByVirtualPathRewritten_sp(IN root_id INT, IN virtual_path_rewritten VARCHAR(1000))
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.virtual_path_rewritten = virtual_path_rewritten;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetDefaultNode_sp //
CREATE PROCEDURE alravia_core_node_GetDefaultNode_sp(IN root_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    JOIN alravia_root_tbl r ON r.default_node_id = n.node_id
    WHERE r.root_id = root_id;
END //

-- include_layouts NULL (GetNodesXML leaves it out) leaves layouts out.
DROP PROCEDURE IF EXISTS alravia_core_node_GetNodes_sp //
CREATE PROCEDURE alravia_core_node_GetNodes_sp(IN root_id INT, IN include_layouts TINYINT(1))
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND (n.layout = 0 OR IFNULL(include_layouts, 0) = 1)
    ORDER BY n.level_in_tree, n.sort_order, n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByMasterTemplate_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByMasterTemplate_sp(IN master_template_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n WHERE n.master_template_id = master_template_id
    ORDER BY n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByRootID_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByRootID_sp(IN root_id INT, IN display TINYINT(1), IN display_in_menus TINYINT(1), IN display_in_lists TINYINT(1))
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.display = display
      AND n.display_in_menus = display_in_menus AND n.display_in_lists = display_in_lists
    ORDER BY n.level_in_tree, n.sort_order, n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByGroupID_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByGroupID_sp(IN group_id INT, IN only_displayable TINYINT(1))
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    JOIN alravia_nodegroup_xref x ON x.node_id = n.node_id
    WHERE x.group_id = group_id AND (IFNULL(only_displayable, 0) = 0 OR n.display = 1)
    ORDER BY n.sort_order, n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByPublishDateRange_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByPublishDateRange_sp(IN root_id INT, IN start_date DATETIME, IN end_date DATETIME)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.layout = 0 AND n.publish_date BETWEEN start_date AND end_date
    ORDER BY n.publish_date DESC;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesManagedByPublish_sp //
CREATE PROCEDURE alravia_core_node_GetNodesManagedByPublish_sp(IN root_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.managed_on_publish = 1
    ORDER BY n.node_id;
END //

-- Nodes that have node controls in the given publish.
DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByPendingPublish_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByPendingPublish_sp(IN publish_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.node_id IN (SELECT c.node_id FROM alravia_nodecontrol_tbl c WHERE c.publish_id = publish_id)
    ORDER BY n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByChildComponentID_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByChildComponentID_sp(IN root_id INT, IN child_component_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.child_component_id = child_component_id
    ORDER BY n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByNodeControlSetting_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByNodeControlSetting_sp(IN root_id INT, IN property_name VARCHAR(50), IN value VARCHAR(255))
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id
      AND n.node_id IN (SELECT c.node_id FROM alravia_nodecontrol_tbl c
                        JOIN alravia_nodecontrolsetting_tbl s ON s.node_control_id = c.node_control_id
                        WHERE s.property_name = property_name AND s.Value = value)
    ORDER BY n.node_id;
END //

-- Counts use the same filters as the inline child lists of SqlNodeDataProvider.
DROP PROCEDURE IF EXISTS alravia_core_node_GetChildNodesCount_sp //
CREATE PROCEDURE alravia_core_node_GetChildNodesCount_sp(IN node_id INT)
BEGIN
    SELECT COUNT(*) AS child_count FROM alravia_node_tbl n WHERE n.parent_id = node_id AND n.archived = 0;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetRootNodesForMenuItems_sp //
CREATE PROCEDURE alravia_core_node_GetRootNodesForMenuItems_sp(IN root_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.parent_id IS NULL AND n.layout = 0 AND n.archived = 0
      AND n.display = 1 AND n.display_in_menus = 1 AND n.publish_date <= NOW()
    ORDER BY n.sort_order, n.node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetChildNodesForMenuItemsCount_sp //
CREATE PROCEDURE alravia_core_node_GetChildNodesForMenuItemsCount_sp(IN node_id INT)
BEGIN
    SELECT COUNT(*) AS child_count FROM alravia_node_tbl n
    WHERE n.archived = 0 AND n.parent_id = node_id AND n.display = 1 AND n.display_in_menus = 1
      AND n.publish_date <= NOW();
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetChildNodesPageLinksCount_sp //
CREATE PROCEDURE alravia_core_node_GetChildNodesPageLinksCount_sp(IN node_id INT)
BEGIN
    SELECT COUNT(*) AS child_count FROM alravia_node_tbl n
    WHERE n.archived = 0 AND n.parent_id = node_id AND n.display = 1 AND n.display_in_lists = 1
      AND n.publish_date <= NOW();
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeLayouts_sp //
CREATE PROCEDURE alravia_core_node_GetNodeLayouts_sp(IN root_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n WHERE n.root_id = root_id AND n.layout = 1
      AND n.node_id <> IFNULL((SELECT r.embedded_control_node_id FROM alravia_root_tbl r WHERE r.root_id = n.root_id), 0)
    ORDER BY n.sort_order, n.node_id;
END //

-- 1 when no node and no root uses the layout node, else 0.
DROP PROCEDURE IF EXISTS alravia_core_node_GetTemplateCanBeDeleted_sp //
CREATE PROCEDURE alravia_core_node_GetTemplateCanBeDeleted_sp(IN node_id INT)
BEGIN
    SELECT CASE WHEN EXISTS (SELECT 1 FROM alravia_node_tbl n WHERE n.child_layout_node_id = node_id)
                  OR EXISTS (SELECT 1 FROM alravia_root_tbl r
                             WHERE r.child_layout_node_id = node_id OR r.embedded_control_node_id = node_id)
                THEN 0 ELSE 1 END AS can_be_deleted;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByNodeType_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByNodeType_sp(IN root_id INT, IN node_type_id INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.node_type_id = node_type_id
    ORDER BY n.node_id;
END //

-- Pages only (no layouts, not archived), in sibling order: BranchPages lists level 0 this way.
DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesByLevelInTree_sp //
CREATE PROCEDURE alravia_core_node_GetNodesByLevelInTree_sp(IN root_id INT, IN level_in_tree INT)
BEGIN
    SELECT n.* FROM alravia_node_tbl n
    WHERE n.root_id = root_id AND n.level_in_tree = level_in_tree AND n.layout = 0 AND n.archived = 0
    ORDER BY n.sort_order, n.node_id;
END //

-- root_id 0 counts the nodes of every root.
DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeCount_sp //
CREATE PROCEDURE alravia_core_node_GetNodeCount_sp(IN root_id INT, OUT nodecount INT)
BEGIN
    SET nodecount = (SELECT COUNT(*) FROM alravia_node_tbl n WHERE root_id = 0 OR n.root_id = root_id);
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeTypes_sp //
CREATE PROCEDURE alravia_core_node_GetNodeTypes_sp()
BEGIN
    SELECT t.* FROM alravia_nodetype_tbl t ORDER BY t.sort_order, t.node_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodeType_sp //
CREATE PROCEDURE alravia_core_node_GetNodeType_sp(IN node_type_id INT)
BEGIN
    SELECT t.* FROM alravia_nodetype_tbl t WHERE t.node_type_id = node_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetChildSortTypeID_sp //
CREATE PROCEDURE alravia_core_node_GetChildSortTypeID_sp(IN node_id INT)
BEGIN
    SELECT IFNULL((SELECT n.child_sort_type_id FROM alravia_node_tbl n WHERE n.node_id = node_id), 0) AS child_sort_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetNodesUseLayoutCount_sp //
CREATE PROCEDURE alravia_core_node_GetNodesUseLayoutCount_sp(IN node_id INT)
BEGIN
    SELECT COUNT(*) AS node_count FROM alravia_node_tbl n WHERE n.child_layout_node_id = node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetMaxLevelInTree_sp //
CREATE PROCEDURE alravia_core_node_GetMaxLevelInTree_sp(IN root_id INT)
BEGIN
    SELECT IFNULL(MAX(n.level_in_tree), 0) AS max_level_in_tree FROM alravia_node_tbl n WHERE n.root_id = root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_IncrementViewcount_sp //
CREATE PROCEDURE alravia_core_node_IncrementViewcount_sp(IN root_id INT, IN node_id INT)
BEGIN
    UPDATE alravia_node_tbl n
    SET n.viewcount_historical = n.viewcount_historical + 1,
        n.viewcount_dailymax = GREATEST(n.viewcount_dailymax, n.viewcount_today + 1),
        n.viewcount_today = n.viewcount_today + 1
    WHERE n.node_id = node_id AND n.root_id = root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_UpdateNodeVirtualPathRewritten_sp //
CREATE PROCEDURE alravia_core_node_UpdateNodeVirtualPathRewritten_sp(IN node_id INT, IN virtual_path_rewritten VARCHAR(1000))
BEGIN
    UPDATE alravia_node_tbl n SET n.virtual_path_rewritten = virtual_path_rewritten
    WHERE n.node_id = node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_UpdateEntityKey_sp //
CREATE PROCEDURE alravia_core_node_UpdateEntityKey_sp(IN node_id INT, IN entity_key CHAR(36), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_node_tbl n
    SET n.entity_key = entity_key, n.last_modified_date = NOW(), n.last_modified_by = last_modified_by
    WHERE n.node_id = node_id;
END //

-- level_in_tree = parent's level + 1 (0 at the top). sort_order: first among its siblings when
-- the parent sorts ManualNodesInsertedFirst (child_sort_type_id 7, the others move down one),
-- else last (max + 1). Siblings = same root, same parent, same layout flag.
DROP PROCEDURE IF EXISTS alravia_core_node_InsertNode_sp //
CREATE PROCEDURE alravia_core_node_InsertNode_sp(
    IN parent_id INT, IN root_id INT, IN node_type_id INT, IN component_id INT,
    IN child_layout_node_id INT, IN child_component_id INT, IN child_sort_type_id INT,
    IN master_template_id INT, IN theme_id INT,
    IN page_link_text VARCHAR(500), IN page_link_css VARCHAR(50), IN menu_item_text VARCHAR(50),
    IN menu_item_css VARCHAR(50), IN link_rel VARCHAR(50), IN link_title VARCHAR(50),
    IN page_anchor VARCHAR(50), IN short_description VARCHAR(2000), IN page_title VARCHAR(255),
    IN meta_keywords VARCHAR(255), IN meta_description VARCHAR(500), IN meta_abstract VARCHAR(255),
    IN meta_author VARCHAR(50), IN meta_robots VARCHAR(50), IN meta_copyright VARCHAR(50),
    IN thumbnail VARCHAR(255), IN main_photo VARCHAR(255), IN slug VARCHAR(255),
    IN publish_date DATETIME, IN external_url VARCHAR(255), IN external_target VARCHAR(50),
    IN display TINYINT(1), IN display_in_menus TINYINT(1), IN display_in_lists TINYINT(1),
    IN `ssl` TINYINT(1), IN layout TINYINT(1),
    IN sitemap_url_priority DECIMAL(3,2), IN sitemap_change_frequency CHAR(1),
    IN last_modified_by VARCHAR(50), OUT node_id INT)
BEGIN
    DECLARE v_level INT;
    DECLARE v_sort INT;
    SET v_level = IFNULL((SELECT p.level_in_tree + 1 FROM alravia_node_tbl p WHERE p.node_id = parent_id), 0);
    IF IFNULL((SELECT p.child_sort_type_id FROM alravia_node_tbl p WHERE p.node_id = parent_id), 0) = 7 THEN
        UPDATE alravia_node_tbl s SET s.sort_order = s.sort_order + 1
        WHERE s.root_id = root_id AND s.parent_id <=> parent_id AND s.layout = layout;
        SET v_sort = 1;
    ELSE
        SET v_sort = IFNULL((SELECT MAX(s.sort_order) FROM alravia_node_tbl s
                             WHERE s.root_id = root_id AND s.parent_id <=> parent_id AND s.layout = layout), 0) + 1;
    END IF;
    INSERT INTO alravia_node_tbl (parent_id, root_id, node_type_id, component_id,
        child_layout_node_id, child_component_id, child_sort_type_id, master_template_id, theme_id,
        page_link_text, page_link_css, menu_item_text, menu_item_css, link_rel, link_title,
        page_anchor, short_description, page_title, meta_keywords, meta_description, meta_abstract,
        meta_author, meta_robots, meta_copyright, thumbnail, main_photo, slug, publish_date,
        external_url, external_target, display, display_in_menus, display_in_lists, `ssl`,
        sort_order, viewcount_historical, viewcount_today, viewcount_dailymax, level_in_tree,
        layout, archived, entity_key, managed_on_publish, sitemap_url_priority,
        sitemap_change_frequency, created_date, last_modified_date, last_modified_by)
    VALUES (parent_id, root_id, node_type_id, component_id,
        child_layout_node_id, child_component_id, child_sort_type_id, master_template_id, theme_id,
        page_link_text, page_link_css, menu_item_text, menu_item_css, link_rel, link_title,
        page_anchor, short_description, page_title, meta_keywords, meta_description, meta_abstract,
        meta_author, meta_robots, meta_copyright, thumbnail, main_photo, slug, publish_date,
        external_url, external_target, display, display_in_menus, display_in_lists, `ssl`,
        v_sort, 0, 0, 0, v_level,
        layout, 0, UUID(), 0, sitemap_url_priority,
        sitemap_change_frequency, NOW(), NOW(), last_modified_by);
    SET node_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_node_UpdateNode_sp //
CREATE PROCEDURE alravia_core_node_UpdateNode_sp(
    IN node_id INT,
    IN parent_id INT, IN root_id INT, IN node_type_id INT, IN component_id INT,
    IN child_layout_node_id INT, IN child_component_id INT, IN child_sort_type_id INT,
    IN master_template_id INT, IN theme_id INT,
    IN page_link_text VARCHAR(500), IN page_link_css VARCHAR(50), IN menu_item_text VARCHAR(50),
    IN menu_item_css VARCHAR(50), IN link_rel VARCHAR(50), IN link_title VARCHAR(50),
    IN page_anchor VARCHAR(50), IN short_description VARCHAR(2000), IN page_title VARCHAR(255),
    IN meta_keywords VARCHAR(255), IN meta_description VARCHAR(500), IN meta_abstract VARCHAR(255),
    IN meta_author VARCHAR(50), IN meta_robots VARCHAR(50), IN meta_copyright VARCHAR(50),
    IN thumbnail VARCHAR(255), IN main_photo VARCHAR(255), IN slug VARCHAR(255),
    IN publish_date DATETIME, IN external_url VARCHAR(255), IN external_target VARCHAR(50),
    IN display TINYINT(1), IN display_in_menus TINYINT(1), IN display_in_lists TINYINT(1),
    IN `ssl` TINYINT(1), IN sort_order INT, IN layout TINYINT(1), IN archived TINYINT(1),
    IN level_in_tree INT, IN managed_on_publish TINYINT(1),
    IN sitemap_url_priority DECIMAL(3,2), IN sitemap_change_frequency CHAR(1),
    IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_node_tbl n SET
        n.parent_id = parent_id, n.root_id = root_id, n.node_type_id = node_type_id,
        n.component_id = component_id, n.child_layout_node_id = child_layout_node_id,
        n.child_component_id = child_component_id, n.child_sort_type_id = child_sort_type_id,
        n.master_template_id = master_template_id, n.theme_id = theme_id,
        n.page_link_text = page_link_text, n.page_link_css = page_link_css,
        n.menu_item_text = menu_item_text, n.menu_item_css = menu_item_css,
        n.link_rel = link_rel, n.link_title = link_title, n.page_anchor = page_anchor,
        n.short_description = short_description, n.page_title = page_title,
        n.meta_keywords = meta_keywords, n.meta_description = meta_description,
        n.meta_abstract = meta_abstract, n.meta_author = meta_author, n.meta_robots = meta_robots,
        n.meta_copyright = meta_copyright, n.thumbnail = thumbnail, n.main_photo = main_photo,
        n.slug = slug, n.publish_date = publish_date, n.external_url = external_url,
        n.external_target = external_target, n.display = display,
        n.display_in_menus = display_in_menus, n.display_in_lists = display_in_lists,
        n.`ssl` = `ssl`, n.sort_order = sort_order, n.layout = layout, n.archived = archived,
        n.level_in_tree = level_in_tree, n.managed_on_publish = managed_on_publish,
        n.sitemap_url_priority = sitemap_url_priority,
        n.sitemap_change_frequency = sitemap_change_frequency,
        n.last_modified_date = NOW(), n.last_modified_by = last_modified_by
    WHERE n.node_id = node_id;
END //

-- theme_id NULL clears the theme. parent_id NULL: every node of the root; else its children.
DROP PROCEDURE IF EXISTS alravia_core_node_UpdateNodeThemes_sp //
CREATE PROCEDURE alravia_core_node_UpdateNodeThemes_sp(IN root_id INT, IN theme_id INT, IN parent_id INT, IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_node_tbl n
    SET n.theme_id = theme_id, n.last_modified_date = NOW(), n.last_modified_by = last_modified_by
    WHERE n.root_id = root_id AND (parent_id IS NULL OR n.parent_id = parent_id);
END //

DROP PROCEDURE IF EXISTS alravia_core_node_DeleteNode_sp //
CREATE PROCEDURE alravia_core_node_DeleteNode_sp(IN node_id INT)
BEGIN
    DELETE n FROM alravia_node_tbl n WHERE n.node_id = node_id;
END //

-- Checked with ">= 0", so the root's node controls, their settings and html, group and tag
-- links and comments go too.
DROP PROCEDURE IF EXISTS alravia_core_node_DeleteNodesByRootID_sp //
CREATE PROCEDURE alravia_core_node_DeleteNodesByRootID_sp(IN root_id INT)
BEGIN
    DELETE h FROM alravia_nodecontrolhtml_tbl h
        JOIN alravia_nodecontrol_tbl c ON c.node_control_id = h.node_control_id
        JOIN alravia_node_tbl n ON n.node_id = c.node_id WHERE n.root_id = root_id;
    DELETE s FROM alravia_nodecontrolsetting_tbl s
        JOIN alravia_nodecontrol_tbl c ON c.node_control_id = s.node_control_id
        JOIN alravia_node_tbl n ON n.node_id = c.node_id WHERE n.root_id = root_id;
    DELETE c FROM alravia_nodecontrol_tbl c
        JOIN alravia_node_tbl n ON n.node_id = c.node_id WHERE n.root_id = root_id;
    DELETE x FROM alravia_nodegroup_xref x
        JOIN alravia_node_tbl n ON n.node_id = x.node_id WHERE n.root_id = root_id;
    DELETE t FROM alravia_taggedentity_xref t
        JOIN alravia_node_tbl n ON n.entity_key = t.entity_key WHERE n.root_id = root_id;
    DELETE m FROM alravia_comment_tbl m
        JOIN alravia_node_tbl n ON n.entity_key = m.entity_key WHERE n.root_id = root_id;
    DELETE n FROM alravia_node_tbl n WHERE n.root_id = root_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetChildNodesSortOrder_sp //
CREATE PROCEDURE alravia_core_node_GetChildNodesSortOrder_sp(IN node_id INT)
BEGIN
    SELECT s.* FROM alravia_childsorttype_tbl s
    JOIN alravia_node_tbl n ON n.child_sort_type_id = s.child_sort_type_id
    WHERE n.node_id = node_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_node_GetChildNodeSorts_sp //
CREATE PROCEDURE alravia_core_node_GetChildNodeSorts_sp()
BEGIN
    SELECT s.* FROM alravia_childsorttype_tbl s ORDER BY s.sort_order, s.child_sort_type_id;
END //

-- The siblings ahead of the node move down one and the node takes sort_order 1. The node is
-- parked at 0 first, so the last statement always changes (and counts) its row.
DROP PROCEDURE IF EXISTS alravia_core_node_SetToFirstInSortOrder_sp //
CREATE PROCEDURE alravia_core_node_SetToFirstInSortOrder_sp(IN node_id INT)
BEGIN
    DECLARE v_root INT;
    DECLARE v_parent INT;
    DECLARE v_layout TINYINT(1);
    DECLARE v_sort INT;
    SELECT n.root_id, n.parent_id, n.layout, n.sort_order INTO v_root, v_parent, v_layout, v_sort
    FROM alravia_node_tbl n WHERE n.node_id = node_id;
    UPDATE alravia_node_tbl n SET n.sort_order = 0 WHERE n.node_id = node_id;
    UPDATE alravia_node_tbl s SET s.sort_order = s.sort_order + 1
    WHERE s.root_id = v_root AND s.parent_id <=> v_parent AND s.layout = v_layout
      AND s.node_id <> node_id AND s.sort_order < v_sort;
    UPDATE alravia_node_tbl n SET n.sort_order = 1 WHERE n.node_id = node_id;
END //

-- ===========================================================================================
-- Control (SqlControlDataProvider)
-- ===========================================================================================

DROP PROCEDURE IF EXISTS alravia_core_control_GetControl_sp //
CREATE PROCEDURE alravia_core_control_GetControl_sp(IN control_id INT)
BEGIN
    SELECT c.* FROM alravia_control_tbl c WHERE c.control_id = control_id;
END //

-- root_id NULL (left out): every control; else the root's own controls and the shared ones.
DROP PROCEDURE IF EXISTS alravia_core_control_GetControls_sp //
CREATE PROCEDURE alravia_core_control_GetControls_sp(IN root_id INT)
BEGIN
    SELECT c.* FROM alravia_control_tbl c
    WHERE root_id IS NULL OR c.root_id = root_id OR c.root_id IS NULL
    ORDER BY c.Name, c.control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetRootSpecificControls_sp //
CREATE PROCEDURE alravia_core_control_GetRootSpecificControls_sp(IN root_id INT)
BEGIN
    SELECT c.* FROM alravia_control_tbl c WHERE c.root_id = root_id ORDER BY c.Name, c.control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetSharedControls_sp //
CREATE PROCEDURE alravia_core_control_GetSharedControls_sp()
BEGIN
    SELECT c.* FROM alravia_control_tbl c WHERE c.root_id IS NULL ORDER BY c.Name, c.control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetControlsByComponentID_sp //
CREATE PROCEDURE alravia_core_control_GetControlsByComponentID_sp(IN component_id INT)
BEGIN
    SELECT c.* FROM alravia_control_tbl c WHERE c.component_id = component_id
    ORDER BY c.Name, c.control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetControlsByControlTypeID_sp //
CREATE PROCEDURE alravia_core_control_GetControlsByControlTypeID_sp(IN control_type_id INT)
BEGIN
    SELECT c.* FROM alravia_control_tbl c WHERE c.control_type_id = control_type_id
    ORDER BY c.Name, c.control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_InsertControl_sp //
CREATE PROCEDURE alravia_core_control_InsertControl_sp(IN component_id INT, IN root_id INT, IN Name VARCHAR(50),
    IN ascx_source VARCHAR(500), IN ascx_source_editor VARCHAR(500), IN has_editor TINYINT(1),
    IN last_modified_by VARCHAR(50), OUT control_id INT)
BEGIN
    INSERT INTO alravia_control_tbl (component_id, root_id, Name, ascx_source, ascx_source_editor,
        has_editor, created_date, last_modified_date, last_modified_by)
    VALUES (component_id, root_id, Name, ascx_source, ascx_source_editor,
        has_editor, NOW(), NOW(), last_modified_by);
    SET control_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_control_UpdateControl_sp //
CREATE PROCEDURE alravia_core_control_UpdateControl_sp(IN control_id INT, IN component_id INT, IN root_id INT,
    IN Name VARCHAR(50), IN ascx_source VARCHAR(500), IN ascx_source_editor VARCHAR(500),
    IN has_editor TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_control_tbl c SET c.component_id = component_id, c.root_id = root_id,
        c.Name = Name, c.ascx_source = ascx_source, c.ascx_source_editor = ascx_source_editor,
        c.has_editor = has_editor, c.last_modified_date = NOW(), c.last_modified_by = last_modified_by
    WHERE c.control_id = control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_DeleteControl_sp //
CREATE PROCEDURE alravia_core_control_DeleteControl_sp(IN control_id INT)
BEGIN
    DELETE c FROM alravia_control_tbl c WHERE c.control_id = control_id;
END //

-- ControlType --------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS alravia_core_controltype_GetControlType_sp //
CREATE PROCEDURE alravia_core_controltype_GetControlType_sp(IN control_type_id INT)
BEGIN
    SELECT t.* FROM alravia_controltype_tbl t WHERE t.control_type_id = control_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_controltype_GetControlTypes_sp //
CREATE PROCEDURE alravia_core_controltype_GetControlTypes_sp()
BEGIN
    SELECT t.* FROM alravia_controltype_tbl t ORDER BY t.Name, t.control_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_controltype_InsertControlType_sp //
CREATE PROCEDURE alravia_core_controltype_InsertControlType_sp(IN Name VARCHAR(50), IN Description VARCHAR(50),
    IN last_modified_by VARCHAR(50), OUT control_type_id INT)
BEGIN
    INSERT INTO alravia_controltype_tbl (Name, Description, created_date, last_modified_date, last_modified_by)
    VALUES (Name, Description, NOW(), NOW(), last_modified_by);
    SET control_type_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_controltype_UpdateControlType_sp //
CREATE PROCEDURE alravia_core_controltype_UpdateControlType_sp(IN control_type_id INT, IN Name VARCHAR(50),
    IN Description VARCHAR(50), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_controltype_tbl t SET t.Name = Name, t.Description = Description,
        t.last_modified_date = NOW(), t.last_modified_by = last_modified_by
    WHERE t.control_type_id = control_type_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_controltype_DeleteControlType_sp //
CREATE PROCEDURE alravia_core_controltype_DeleteControlType_sp(IN control_type_id INT)
BEGIN
    DELETE t FROM alravia_controltype_tbl t WHERE t.control_type_id = control_type_id;
END //

-- ControlSetting -----------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS alravia_core_control_GetControlSetting_sp //
CREATE PROCEDURE alravia_core_control_GetControlSetting_sp(IN node_control_setting_id INT)
BEGIN
    SELECT s.* FROM alravia_nodecontrolsetting_tbl s WHERE s.node_control_setting_id = node_control_setting_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetControlSettings_sp //
CREATE PROCEDURE alravia_core_control_GetControlSettings_sp(IN node_control_id INT)
BEGIN
    SELECT s.* FROM alravia_nodecontrolsetting_tbl s WHERE s.node_control_id = node_control_id
    ORDER BY s.property_name;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_InsertControlSetting_sp //
CREATE PROCEDURE alravia_core_control_InsertControlSetting_sp(IN node_control_id INT, IN property_name VARCHAR(50),
    IN Value VARCHAR(255), IN always_replicate_on_publish TINYINT(1), IN last_modified_by VARCHAR(50),
    OUT node_control_setting_id INT)
BEGIN
    INSERT INTO alravia_nodecontrolsetting_tbl (node_control_id, property_name, Value,
        always_replicate_on_publish, created_date, last_modified_date, last_modified_by)
    VALUES (node_control_id, property_name, Value, always_replicate_on_publish, NOW(), NOW(), last_modified_by);
    SET node_control_setting_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_control_UpdateControlSetting_sp //
CREATE PROCEDURE alravia_core_control_UpdateControlSetting_sp(IN node_control_setting_id INT, IN node_control_id INT,
    IN property_name VARCHAR(50), IN Value VARCHAR(255), IN always_replicate_on_publish TINYINT(1),
    IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_nodecontrolsetting_tbl s SET s.node_control_id = node_control_id,
        s.property_name = property_name, s.Value = Value,
        s.always_replicate_on_publish = always_replicate_on_publish,
        s.last_modified_date = NOW(), s.last_modified_by = last_modified_by
    WHERE s.node_control_setting_id = node_control_setting_id;
END //

-- Upsert by (node_control_id, property_name); one statement runs, so the count is 1.
DROP PROCEDURE IF EXISTS alravia_core_control_InsertUpdateControlSetting_sp //
CREATE PROCEDURE alravia_core_control_InsertUpdateControlSetting_sp(IN node_control_id INT, IN property_name VARCHAR(50),
    IN Value VARCHAR(255), IN always_replicate_on_publish TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    IF EXISTS (SELECT 1 FROM alravia_nodecontrolsetting_tbl s
               WHERE s.node_control_id = node_control_id AND s.property_name = property_name) THEN
        UPDATE alravia_nodecontrolsetting_tbl s SET s.Value = Value,
            s.always_replicate_on_publish = always_replicate_on_publish,
            s.last_modified_date = NOW(), s.last_modified_by = last_modified_by
        WHERE s.node_control_id = node_control_id AND s.property_name = property_name;
    ELSE
        INSERT INTO alravia_nodecontrolsetting_tbl (node_control_id, property_name, Value,
            always_replicate_on_publish, created_date, last_modified_date, last_modified_by)
        VALUES (node_control_id, property_name, Value, always_replicate_on_publish, NOW(), NOW(), last_modified_by);
    END IF;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_DeleteControlSetting_sp //
CREATE PROCEDURE alravia_core_control_DeleteControlSetting_sp(IN node_control_setting_id INT)
BEGIN
    DELETE s FROM alravia_nodecontrolsetting_tbl s WHERE s.node_control_setting_id = node_control_setting_id;
END //

-- NodeControl --------------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControl_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControl_sp(IN node_control_id INT)
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c WHERE c.node_control_id = node_control_id;
END //

-- display NULL (left out): any.
DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControls_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControls_sp(IN display TINYINT(1))
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c JOIN alravia_node_tbl n ON n.node_id = c.node_id
    WHERE display IS NULL OR c.display = display
    ORDER BY c.node_id, c.contentplaceholder, c.sort_order, c.node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByControlID_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByControlID_sp(IN control_id INT)
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c JOIN alravia_node_tbl n ON n.node_id = c.node_id
    WHERE c.control_id = control_id
    ORDER BY c.node_id, c.contentplaceholder, c.sort_order, c.node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByNodeIDAndControlID_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByNodeIDAndControlID_sp(IN node_id INT, IN control_id INT)
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c WHERE c.node_id = node_id AND c.control_id = control_id
    ORDER BY c.contentplaceholder, c.sort_order, c.node_control_id;
END //

-- The node's controls in the given publish plus the unassociated ones (publish_id NULL);
-- publish_id NULL gives the live set: the unassociated ones and those of the website's current
-- publish (what CopyCurrentPublishNodeControlsToWorkingPublish copies). display NULL (left out): any.
DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByNodeID_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByNodeID_sp(IN node_id INT, IN publish_id INT, IN display TINYINT(1))
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c
    WHERE c.node_id = node_id AND (c.publish_id = publish_id OR c.publish_id IS NULL
        OR (publish_id IS NULL AND c.publish_id IN (SELECT p.publish_id FROM alravia_publish_tbl p
            JOIN alravia_node_tbl n ON n.root_id = p.root_id WHERE n.node_id = node_id AND p.publish_type = 'c')))
      AND (display IS NULL OR c.display = display)
    ORDER BY c.sort_order, c.node_control_id;
END //

-- node_id NULL: every node's controls in the publish.
DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByPublishID_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByPublishID_sp(IN publish_id INT, IN node_id INT)
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c JOIN alravia_node_tbl n ON n.node_id = c.node_id
    WHERE c.publish_id = publish_id AND (node_id IS NULL OR c.node_id = node_id)
    ORDER BY c.node_id, c.contentplaceholder, c.sort_order, c.node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByContentPlaceHolder_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByContentPlaceHolder_sp(IN node_id INT, IN publish_id INT, IN contentplaceholder VARCHAR(255))
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c
    WHERE c.node_id = node_id AND (c.publish_id = publish_id OR c.publish_id IS NULL)
      AND c.contentplaceholder = contentplaceholder
    ORDER BY c.sort_order, c.node_control_id;
END //

-- sort_order: last in its placeholder (max + 1 among the node's controls there, same publish).
DROP PROCEDURE IF EXISTS alravia_core_control_InsertNodeControl_sp //
CREATE PROCEDURE alravia_core_control_InsertNodeControl_sp(IN node_id INT, IN control_id INT, IN publish_id INT,
    IN Name VARCHAR(50), IN contentplaceholder VARCHAR(255), IN display TINYINT(1),
    IN last_modified_by VARCHAR(50), OUT node_control_id INT)
BEGIN
    DECLARE v_sort INT;
    SET v_sort = IFNULL((SELECT MAX(c.sort_order) FROM alravia_nodecontrol_tbl c
                         WHERE c.node_id = node_id AND c.contentplaceholder = contentplaceholder
                           AND c.publish_id <=> publish_id), 0) + 1;
    INSERT INTO alravia_nodecontrol_tbl (node_id, control_id, publish_id, Name, contentplaceholder,
        display, sort_order, node_control_key, created_date, last_modified_date, last_modified_by)
    VALUES (node_id, control_id, publish_id, Name, contentplaceholder,
        display, v_sort, UUID(), NOW(), NOW(), last_modified_by);
    SET node_control_id = LAST_INSERT_ID();
END //

DROP PROCEDURE IF EXISTS alravia_core_control_UpdateNodeControl_sp //
CREATE PROCEDURE alravia_core_control_UpdateNodeControl_sp(IN node_control_id INT, IN node_id INT, IN control_id INT,
    IN publish_id INT, IN Name VARCHAR(50), IN contentplaceholder VARCHAR(255), IN sort_order INT,
    IN display TINYINT(1), IN last_modified_by VARCHAR(50))
BEGIN
    UPDATE alravia_nodecontrol_tbl c SET c.node_id = node_id, c.control_id = control_id,
        c.publish_id = publish_id, c.Name = Name, c.contentplaceholder = contentplaceholder,
        c.sort_order = sort_order, c.display = display,
        c.last_modified_date = NOW(), c.last_modified_by = last_modified_by
    WHERE c.node_control_id = node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_DeleteNodeControl_sp //
CREATE PROCEDURE alravia_core_control_DeleteNodeControl_sp(IN node_control_id INT)
BEGIN
    DELETE c FROM alravia_nodecontrol_tbl c WHERE c.node_control_id = node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlsByControlSetting_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlsByControlSetting_sp(IN property_name VARCHAR(50), IN Value VARCHAR(255))
BEGIN
    SELECT c.* FROM alravia_nodecontrol_tbl c JOIN alravia_node_tbl n ON n.node_id = c.node_id
    WHERE c.node_control_id IN (SELECT s.node_control_id FROM alravia_nodecontrolsetting_tbl s
                                WHERE s.property_name = property_name AND s.Value = Value)
    ORDER BY c.node_id, c.contentplaceholder, c.sort_order, c.node_control_id;
END //

-- NodeControlHtml ----------------------------------------------------------------------------

DROP PROCEDURE IF EXISTS alravia_core_control_GetControlHtml_sp //
CREATE PROCEDURE alravia_core_control_GetControlHtml_sp(IN node_control_id INT)
BEGIN
    SELECT h.content_html FROM alravia_nodecontrolhtml_tbl h WHERE h.node_control_id = node_control_id;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_GetNodeControlHtml_sp //
CREATE PROCEDURE alravia_core_control_GetNodeControlHtml_sp(IN node_control_id INT)
BEGIN
    SELECT h.node_control_id, IFNULL(h.content_html, '') AS content_html,
        h.created_date, h.last_modified_date, h.last_modified_by
    FROM alravia_nodecontrolhtml_tbl h WHERE h.node_control_id = node_control_id;
END //

-- Upsert by node_control_id. "" arrives as NULL and is stored as "", since the reader needs a
-- string. One statement runs, so the count is 1.
DROP PROCEDURE IF EXISTS alravia_core_control_InsertUpdateNodeControlHtml_sp //
CREATE PROCEDURE alravia_core_control_InsertUpdateNodeControlHtml_sp(IN node_control_id INT, IN content_html LONGTEXT,
    IN last_modified_by VARCHAR(50))
BEGIN
    IF EXISTS (SELECT 1 FROM alravia_nodecontrolhtml_tbl h WHERE h.node_control_id = node_control_id) THEN
        UPDATE alravia_nodecontrolhtml_tbl h SET h.content_html = IFNULL(content_html, ''),
            h.last_modified_date = NOW(), h.last_modified_by = last_modified_by
        WHERE h.node_control_id = node_control_id;
    ELSE
        INSERT INTO alravia_nodecontrolhtml_tbl (node_control_id, content_html, created_date,
            last_modified_date, last_modified_by)
        VALUES (node_control_id, IFNULL(content_html, ''), NOW(), NOW(), last_modified_by);
    END IF;
END //

DROP PROCEDURE IF EXISTS alravia_core_control_DeleteNodeControlHtml_sp //
CREATE PROCEDURE alravia_core_control_DeleteNodeControlHtml_sp(IN node_control_id INT)
BEGIN
    DELETE h FROM alravia_nodecontrolhtml_tbl h WHERE h.node_control_id = node_control_id;
END //

DELIMITER ;
