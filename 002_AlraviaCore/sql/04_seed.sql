-- Alravia Core seed rows for a fresh install: the lookup rows the code reads by fixed id, the
-- "Core" component (component_id 1, as in the configuration) and one website, because the admin
-- throws when there is no admin initial root and no /Install directory. INSERT IGNORE keeps a
-- reload harmless.

SET NAMES utf8mb4 COLLATE utf8mb4_general_ci;

-- BLL.NodeType
INSERT IGNORE INTO alravia_nodetype_tbl (node_type_id, name, description, hidden, sort_order, last_modified_by) VALUES
    (1, 'Web Page', 'A page of content', 0, 1, 'install'),
    (2, 'Folder', 'A folder that groups pages', 0, 2, 'install'),
    (3, 'External Url', 'A link to another address', 0, 3, 'install'),
    (4, 'Local File', 'A link to a file on this site', 0, 4, 'install');

-- BLL.ChildSortType
INSERT IGNORE INTO alravia_childsorttype_tbl (child_sort_type_id, name, description, sort_order, last_modified_by) VALUES
    (1, 'Publish date, newest first', 'PublishDateDESC', 1, 'install'),
    (2, 'Publish date, oldest first', 'PublishDateASC', 2, 'install'),
    (3, 'Menu text A-Z', 'MenuItemTextASC', 3, 'install'),
    (4, 'Menu text Z-A', 'MenuItemTextDESC', 4, 'install'),
    (5, 'Page link text A-Z', 'PageLinkTextASC', 5, 'install'),
    (6, 'Page link text Z-A', 'PageLinkTextDESC', 6, 'install'),
    (7, 'Manual, new pages first', 'ManualNodesInsertedFirst', 7, 'install'),
    (8, 'Manual, new pages last', 'ManualNodesInsertedLast', 8, 'install');

-- Shared by every root (root_id NULL). admin_virtual_path is a format string: {0} = admin path.
INSERT IGNORE INTO alravia_component_tbl (component_id, root_id, name, menu_text, panel_ascx, manages_node, admin_virtual_path, last_modified_by) VALUES
    (1, NULL, 'Core', 'Pages', NULL, 1, '{0}', 'install');

-- The website the admin opens on, reachable as localhost and 127.0.0.1.
INSERT IGNORE INTO alravia_root_tbl (root_id, name, description, admin_initial_root, enforce_primary_domain, last_modified_by) VALUES
    (1, 'Alravia', 'Default website', 1, 0, 'install');

INSERT IGNORE INTO alravia_domain_tbl (domain_id, root_id, domain_name, primary_domain, last_modified_by) VALUES
    (1, 1, 'localhost', 1, 'install'),
    (2, 1, '127.0.0.1', 0, 'install');
