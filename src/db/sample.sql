-- Sample data: the head office and a branch, their staff and a handful of materials.
INSERT INTO shop VALUES (1, 'HQ'), (2, 'Branch 1');
INSERT INTO staffrole VALUES (1, 'Manager', 1, 1, 1), (2, 'Clerk', 1, 0, 0);
INSERT INTO staff VALUES (1, 'Anna', 'Manager', 1, 1), (2, 'Ben', 'Clerk', 2, 1), (3, 'Carla', 'Branch', 1, 2);
INSERT INTO unit VALUES (1, 'kg'), (2, 'bottle'), (3, 'piece');
INSERT INTO material VALUES (1, 'M001', 'Rice', 1), (2, 'M002', 'Sugar', 1), (3, 'M003', 'Soy sauce', 2), (4, 'M004', 'Napkin', 3);
INSERT INTO stockrequestmaterial VALUES (1, 1, 10, 50), (1, 2, 5, 20), (1, 3, 12, 48), (1, 4, 100, 500);
