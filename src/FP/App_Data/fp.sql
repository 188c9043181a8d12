-- The fp site's database: the tables that MyDatabaseEntities1 maps, and the site's admin.
CREATE TABLE "Users" ("Id" serial PRIMARY KEY, "Name" text, "Password" text, "Email" text, "Address" text,
    "image" text, "Type" text, "Comment" text);
CREATE TABLE "Projects" ("Id" serial PRIMARY KEY, "Name" text, "Description" text, "Price" int4);
CREATE TABLE "Furnitures" ("Id" serial PRIMARY KEY, "Name" text, "ProjectId" int4);
CREATE TABLE "Interiors" ("Id" serial PRIMARY KEY, "Name" text, "ProjectId" int4);
CREATE TABLE "Images" ("Id" serial PRIMARY KEY, "Category" text, "Type" text, "Picture" text);
CREATE TABLE "Comments" ("Id" serial PRIMARY KEY, "Uid" int4, "Iid" int4, "Type" text, "Category" text, "UComment" text);
CREATE TABLE "Favoruites" ("Id" serial PRIMARY KEY, "uid" int4, "iid" int4);
CREATE TABLE "Contacts" ("Id" serial PRIMARY KEY, "Name" text, "PhoneNumber" text, "Email" text, "Comment" text);
INSERT INTO "Users" ("Name", "Password", "Email", "Type") VALUES ('admin', 'admin', 'admin@fp.local', 'Admin');
