-- Alravia Core schema for MariaDB 10.11 (stand-in for the SQL Server schema the
-- Sql*DataProvider classes call).
-- Every table carries the audit columns created_date, last_modified_date, last_modified_by.
-- Relations are soft (no FOREIGN KEY constraints). Note: `ssl` is a reserved word in MariaDB.
--
-- Notes for procedure writers (checked on MariaDB 10.11 through MySqlConnector 2.4.0):
-- * The rows-affected count a CALL returns is the SUM over every statement the procedure runs
--   (UPDATE/DELETE/INSERT rows, +1 for each SELECT ... INTO, nested CALLs, functions and
--   triggers included), not the last statement's count. IF EXISTS (...) and SET v = (SELECT ...)
--   add nothing. So a procedure checked with "= 1" must write only its main row.
-- * MySqlConnector sets CLIENT_FOUND_ROWS: an UPDATE counts matched rows, even when unchanged.
--   INSERT ... ON DUPLICATE KEY UPDATE counts 2 for a changed existing row.
-- * Procedure names are limited to 64 characters.

SET NAMES utf8mb4 COLLATE utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_root_tbl;
CREATE TABLE alravia_root_tbl (
    root_id INT NOT NULL AUTO_INCREMENT,
    name VARCHAR(50) NOT NULL,
    description VARCHAR(500) NULL,
    website_key CHAR(36) NOT NULL DEFAULT (UUID()),
    admin_initial_root TINYINT(1) NOT NULL DEFAULT 0,
    default_node_id INT NULL,
    child_layout_node_id INT NULL,
    embedded_control_node_id INT NULL,
    enforce_primary_domain TINYINT(1) NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (root_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_domain_tbl;
CREATE TABLE alravia_domain_tbl (
    domain_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NULL,
    domain_name VARCHAR(255) NOT NULL,
    primary_domain TINYINT(1) NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (domain_id),
    KEY ix_domain_name (domain_name),
    KEY ix_domain_root (root_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_node_tbl;
CREATE TABLE alravia_node_tbl (
    node_id INT NOT NULL AUTO_INCREMENT,
    parent_id INT NULL,
    root_id INT NOT NULL,
    node_type_id INT NOT NULL DEFAULT 0,
    component_id INT NOT NULL DEFAULT 0,
    child_layout_node_id INT NULL,
    child_component_id INT NULL,
    child_sort_type_id INT NULL,
    master_template_id INT NOT NULL DEFAULT 0,
    theme_id INT NULL,
    page_link_text VARCHAR(500) NULL,
    page_link_css VARCHAR(50) NULL,
    menu_item_text VARCHAR(50) NULL,
    menu_item_css VARCHAR(50) NULL,
    link_rel VARCHAR(50) NULL,
    link_title VARCHAR(50) NULL,
    page_anchor VARCHAR(50) NULL,
    short_description VARCHAR(2000) NULL,
    page_title VARCHAR(255) NULL,
    meta_keywords VARCHAR(255) NULL,
    meta_description VARCHAR(500) NULL,
    meta_abstract VARCHAR(255) NULL,
    meta_author VARCHAR(50) NULL,
    meta_robots VARCHAR(50) NULL,
    meta_copyright VARCHAR(50) NULL,
    thumbnail VARCHAR(255) NULL,
    main_photo VARCHAR(255) NULL,
    publish_date DATETIME NULL,
    external_url VARCHAR(255) NULL,
    external_target VARCHAR(50) NULL,
    display TINYINT(1) NOT NULL DEFAULT 0,
    display_in_menus TINYINT(1) NOT NULL DEFAULT 0,
    display_in_lists TINYINT(1) NOT NULL DEFAULT 0,
    `ssl` TINYINT(1) NOT NULL DEFAULT 0,
    sort_order INT NOT NULL DEFAULT 0,
    viewcount_historical INT NOT NULL DEFAULT 0,
    viewcount_today INT NOT NULL DEFAULT 0,
    viewcount_dailymax INT NOT NULL DEFAULT 0,
    level_in_tree INT NOT NULL DEFAULT 0,
    layout TINYINT(1) NOT NULL DEFAULT 0,
    archived TINYINT(1) NOT NULL DEFAULT 0,
    entity_key CHAR(36) NULL DEFAULT (UUID()),
    managed_on_publish TINYINT(1) NOT NULL DEFAULT 0,
    slug VARCHAR(255) NULL,
    virtual_path_rewritten VARCHAR(1000) NULL,
    sitemap_url_priority DECIMAL(3,2) NULL,
    sitemap_change_frequency CHAR(1) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_id),
    UNIQUE KEY ux_node_entity_key (entity_key),
    KEY ix_node_root_path (root_id, virtual_path_rewritten(255)),
    KEY ix_node_parent (parent_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_nodetype_tbl;
CREATE TABLE alravia_nodetype_tbl (
    node_type_id INT NOT NULL,
    name VARCHAR(50) NOT NULL,
    description VARCHAR(255) NULL,
    hidden TINYINT(1) NOT NULL DEFAULT 0,
    sort_order INT NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_type_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_childsorttype_tbl;
CREATE TABLE alravia_childsorttype_tbl (
    child_sort_type_id INT NOT NULL,
    name VARCHAR(50) NOT NULL,
    description VARCHAR(255) NULL,
    sort_order INT NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (child_sort_type_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_component_tbl;
CREATE TABLE alravia_component_tbl (
    component_id INT NOT NULL,
    root_id INT NULL,
    name VARCHAR(50) NOT NULL,
    menu_text VARCHAR(50) NULL,
    panel_ascx VARCHAR(255) NULL,
    manages_node TINYINT(1) NOT NULL DEFAULT 0,
    admin_virtual_path VARCHAR(255) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (component_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_control_tbl;
CREATE TABLE alravia_control_tbl (
    control_id INT NOT NULL AUTO_INCREMENT,
    component_id INT NULL,
    root_id INT NULL,
    Name VARCHAR(50) NOT NULL,
    ascx_source VARCHAR(500) NOT NULL,
    ascx_source_editor VARCHAR(500) NULL,
    has_editor TINYINT(1) NOT NULL DEFAULT 0,
    control_type_id INT NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (control_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_controltype_tbl;
CREATE TABLE alravia_controltype_tbl (
    control_type_id INT NOT NULL AUTO_INCREMENT,
    Name VARCHAR(50) NOT NULL,
    Description VARCHAR(50) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (control_type_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_nodecontrol_tbl;
CREATE TABLE alravia_nodecontrol_tbl (
    node_control_id INT NOT NULL AUTO_INCREMENT,
    node_id INT NOT NULL,
    control_id INT NOT NULL,
    publish_id INT NULL,
    Name VARCHAR(50) NULL,
    contentplaceholder VARCHAR(255) NOT NULL,
    display TINYINT(1) NOT NULL DEFAULT 0,
    sort_order INT NOT NULL DEFAULT 0,
    node_control_key CHAR(36) NOT NULL DEFAULT (UUID()),
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_control_id),
    KEY ix_nodecontrol_node (node_id),
    KEY ix_nodecontrol_publish (publish_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_nodecontrolsetting_tbl;
CREATE TABLE alravia_nodecontrolsetting_tbl (
    node_control_setting_id INT NOT NULL AUTO_INCREMENT,
    node_control_id INT NOT NULL,
    property_name VARCHAR(50) NOT NULL,
    Value VARCHAR(255) NULL,
    always_replicate_on_publish TINYINT(1) NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_control_setting_id),
    UNIQUE KEY ux_nodecontrolsetting (node_control_id, property_name)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_nodecontrolhtml_tbl;
CREATE TABLE alravia_nodecontrolhtml_tbl (
    node_control_id INT NOT NULL,
    content_html LONGTEXT NOT NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_control_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_mastertemplate_tbl;
CREATE TABLE alravia_mastertemplate_tbl (
    master_template_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NOT NULL DEFAULT 0,
    Name VARCHAR(255) NULL,
    master_virtual_path VARCHAR(500) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (master_template_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_theme_tbl;
CREATE TABLE alravia_theme_tbl (
    theme_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NOT NULL,
    name VARCHAR(50) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (theme_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_group_tbl;
CREATE TABLE alravia_group_tbl (
    group_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NULL,
    Name VARCHAR(50) NOT NULL,
    Description VARCHAR(255) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (group_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_nodegroup_xref;
CREATE TABLE alravia_nodegroup_xref (
    node_id INT NOT NULL,
    group_id INT NOT NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (node_id, group_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_tag_tbl;
CREATE TABLE alravia_tag_tbl (
    tag_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NOT NULL,
    bundle_id INT NULL,
    Name VARCHAR(50) NOT NULL,
    used_by_code TINYINT(1) NOT NULL DEFAULT 0,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (tag_id),
    UNIQUE KEY ux_tag_root_name (root_id, Name)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_tagbundle_tbl;
CREATE TABLE alravia_tagbundle_tbl (
    bundle_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NOT NULL,
    Name VARCHAR(50) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (bundle_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_taggedentity_xref;
CREATE TABLE alravia_taggedentity_xref (
    tag_id INT NOT NULL,
    entity_key CHAR(36) NOT NULL,
    entity_type VARCHAR(2) NOT NULL DEFAULT 'n',
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (tag_id, entity_key),
    KEY ix_taggedentity_key (entity_key)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_comment_tbl;
CREATE TABLE alravia_comment_tbl (
    comment_id INT NOT NULL AUTO_INCREMENT,
    entity_key CHAR(36) NOT NULL,
    author VARCHAR(50) NULL,
    email VARCHAR(50) NULL,
    website VARCHAR(255) NULL,
    date_added DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    body LONGTEXT NULL,
    ip VARCHAR(50) NULL,
    approved TINYINT(1) NOT NULL DEFAULT 0,
    notify TINYINT(1) NOT NULL DEFAULT 0,
    spam TINYINT(1) NOT NULL DEFAULT 0,
    comment_key CHAR(36) NOT NULL DEFAULT (UUID()),
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (comment_id),
    UNIQUE KEY ux_comment_key (comment_key),
    KEY ix_comment_entity (entity_key)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_pingservice_tbl;
CREATE TABLE alravia_pingservice_tbl (
    ping_service_id INT NOT NULL AUTO_INCREMENT,
    uri VARCHAR(255) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (ping_service_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_publish_tbl;
CREATE TABLE alravia_publish_tbl (
    publish_id INT NOT NULL AUTO_INCREMENT,
    root_id INT NOT NULL,
    publish_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    publish_type VARCHAR(50) NOT NULL,
    header_includes VARCHAR(500) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (publish_id),
    KEY ix_publish_root_type (root_id, publish_type)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

DROP TABLE IF EXISTS alravia_publishtask_tbl;
CREATE TABLE alravia_publishtask_tbl (
    publish_task_id INT NOT NULL AUTO_INCREMENT,
    publish_id INT NOT NULL,
    task VARCHAR(100) NOT NULL,
    parameter_list VARCHAR(1000) NULL,
    created_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_date DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    last_modified_by VARCHAR(50) NULL,
    PRIMARY KEY (publish_task_id),
    KEY ix_publishtask_publish (publish_id)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4 COLLATE=utf8mb4_general_ci;

-- Latest change to a page: the node row itself or any of its page modules (node controls,
-- their settings and html). Called by the inline SQL of SqlNodeDataProvider.GetMostRecentlyUpdatedNodes.
DROP FUNCTION IF EXISTS fn_LastModifiedForMostRecentlyUpdatedNode;
DELIMITER //
CREATE FUNCTION fn_LastModifiedForMostRecentlyUpdatedNode(p_node_id INT) RETURNS DATETIME
    READS SQL DATA
BEGIN
    DECLARE v_node DATETIME;
    DECLARE v_nc DATETIME;
    DECLARE v_setting DATETIME;
    DECLARE v_html DATETIME;
    SELECT last_modified_date INTO v_node FROM alravia_node_tbl WHERE node_id = p_node_id;
    SELECT MAX(last_modified_date) INTO v_nc FROM alravia_nodecontrol_tbl WHERE node_id = p_node_id;
    SELECT MAX(s.last_modified_date) INTO v_setting
        FROM alravia_nodecontrolsetting_tbl s
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = s.node_control_id
        WHERE nc.node_id = p_node_id;
    SELECT MAX(h.last_modified_date) INTO v_html
        FROM alravia_nodecontrolhtml_tbl h
        JOIN alravia_nodecontrol_tbl nc ON nc.node_control_id = h.node_control_id
        WHERE nc.node_id = p_node_id;
    RETURN GREATEST(IFNULL(v_node, '1753-01-01'), IFNULL(v_nc, '1753-01-01'),
                    IFNULL(v_setting, '1753-01-01'), IFNULL(v_html, '1753-01-01'));
END //
DELIMITER ;
